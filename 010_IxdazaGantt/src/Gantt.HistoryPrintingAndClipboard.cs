/*
 * Keeps the control's undo/redo history, item edit dialogs, bitmap export, deletion and clipboard
 * commands. History is six stacks that move together: tasks, groups, resources, skills, calendars,
 * and a view-state proxy (m_GanttHistory). HistorySetUndoPoint pushes a memento onto each stack
 * under LockMomentum. Undo and Redo pop the stacks, finalize each collection, rewire collection
 * events and rebuild the selection from the items' Selected flags, and only then read the view
 * state back. Cut, Copy and Paste move the selection as XML under ItemsClipboardFormat. Cut and
 * Delete both go through DeleteSelectedItems, which sets an undo point before it removes anything,
 * and Paste sets one before it reads the clipboard.
 */
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Data;
using System.Threading;
using System.Security.Permissions;
using Ixdaza.Gantt.Dialogs;
using Ixdaza.Gantt.Interfaces;
using Ixdaza.Gantt.History;
using Ixdaza.Gantt.Calendars;
using Ixdaza.Gantt.Calendars.Dialogs;

namespace Ixdaza.Gantt
{
    public sealed partial class Gantt : System.Windows.Forms.Control, ISupportInitialize,
        ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner,
        ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
    {
        #region History

        /// <summary>
        /// Resets the control to an empty project. Every collection is emptied with Clear(false),
        /// the counters, colour cycler, modified flag, history and search state are reset, and
        /// layout stays suspended for the whole reset. ItemsChanged is raised only after layout
        /// resumes, so listeners see the finished empty state.
        /// </summary>
        public void ClearData()
        {
            // Raised before anything is touched, so handlers still see the old data.
            if (BeforeClearData != null) { BeforeClearData(this, EventArgs.Empty); }

            SuspendItemLayout();

            m_Tasks.Clear(false);
            m_Groups.Clear(false);
            m_Resources.Clear(false);
            m_Skills.Clear(false);
            // The calendar list is refilled straight away, so the cleared project holds the
            // default calendar rather than no calendar.
            m_CalendarList.Clear(false); m_CalendarList.AddDefaultCalendar();
            m_Project.ResetNew();
            m_SelectedItems.Clear(false);
            m_LastHoverItem = null;
            m_LastSelectedItem = null;
            ResetRowIndexCache();
            CalcParams(true);
            m_NewTaskCount = 0;
            m_ColorCycler.Reset();
            ResetModified();
            // Clearing history here means Undo cannot bring back the project that was just
            // discarded. HistoryClear also raises HistoryChanged.
            HistoryClear();
            m_SearchSettings.ResetLastRowIndex();
            m_SearchSettings.SearchString = "";
            SetBaseFont(this.Font);
            GC.Collect();
            ResumeItemLayout();
            RaiseItemsChanged();
        }

        /// <summary>
        /// Derives m_SelectedItems from the Selected flag on each task and then each group.
        /// Resources are not scanned. Undo and Redo call this because the restored items carry
        /// their own Selected flags, which the list must match.
        /// </summary>
        public void RebuildSelectedItems()
        {
            SuspendItemLayout();
            m_SelectedItems.Clear(false);

            foreach (GanttItem item in m_Tasks)
            {
                if (item.Selected)
                {
                    m_SelectedItems.Add(item);
                }
            }

            foreach (GanttItem item in m_Groups)
            {
                if (item.Selected)
                {
                    m_SelectedItems.Add(item);
                }
            }
            ResumeItemLayout();
        }

        /// <summary>
        /// Does nothing when editing is off or no stack has an entry. Each stack is undone only if
        /// it has an entry, so a stack that is already empty is skipped while the others still step
        /// back.
        /// </summary>
        public void Undo()
        {
            if (!m_AllowEdit) { return; }
            if (!CanUndo) { return; }
            // The mode is captured before the restore so that ViewModeChanged fires only when the
            // restored proxy actually switched the mode.
            ViewModes oldViewMode = m_ViewMode;
            // The same lock guards HistorySetUndoPoint and the isolated operations, so a snapshot
            // and a restore cannot interleave across threads.
            lock (LockMomentum)
            {
                Cursor.Current = Cursors.WaitCursor;
                SuspendItemLayout();
                ResetRowIndexCache();
                if (historySkills.CanUndo) { historySkills.Undo(); }
                if (historyCalendars.CanUndo) { historyCalendars.Undo(); }
                if (historyGroups.CanUndo) { historyGroups.Undo(); }
                if (historyResources.CanUndo) { historyResources.Undo(); }
                if (historyTasks.CanUndo) { historyTasks.Undo(); }
                // Each restored collection is finalized with this control as owner before any of
                // them is used for layout.
                m_CalendarList.FinalizeDeSerialization(this);
                m_Skills.FinalizeDeSerialization(this);
                m_Groups.FinalizeDeSerialization(this);
                m_Resources.FinalizeDeSerialization(this);
                m_Tasks.FinalizeDeSerialization(this);
                // The owner interface setters further down let a restore assign new collection
                // instances, so the collection event handlers are wired again here.
                SetupCollectionEvents();
                RebuildSelectedItems();
                // The view settings are read back once the collections are finalized and the
                // selection rebuilt, so the last selected item is looked up by key in the final
                // task and group collections.
                if (historyGantt.CanUndo) { historyGantt.Undo(); GetGanttHistoryProxyValues(); }
                // Standard view recomputes layout and repaints. Any other mode rebuilds the
                // resource bars from the restored tasks and resources instead.
                if (m_ViewMode == ViewModes.Standard)
                {
                    CalcParams();
                    Invalidate();
                }
                else
                {
                    CreateResourceBars();
                }
                ResumeItemLayout();
                Refresh();
                Cursor.Current = Cursors.Default;
            }
            // These events are raised after the lock is released and the cursor is reset.
            RaiseItemsChanged();
            if (UndoRedoCalled != null) { UndoRedoCalled(this, EventArgs.Empty); }
            if (ViewModeChanged != null && m_ViewMode != oldViewMode) { ViewModeChanged(this, EventArgs.Empty); }
        }

        /// <summary>
        /// Mirror of Undo. Each stack that has a redo entry steps forward, then the same finalize,
        /// rewire, reselect and view-restore sequence runs in the same order.
        /// </summary>
        public void Redo()
        {
            if (!m_AllowEdit) { return; }
            if (!CanRedo) { return; }
            ViewModes oldViewMode = m_ViewMode;
            lock (LockMomentum)
            {
                Cursor.Current = Cursors.WaitCursor;
                SuspendItemLayout();
                ResetRowIndexCache();
                if (historySkills.CanRedo) { historySkills.Redo(); }
                if (historyCalendars.CanRedo) { historyCalendars.Redo(); }
                if (historyGroups.CanRedo) { historyGroups.Redo(); }
                if (historyResources.CanRedo) { historyResources.Redo(); }
                if (historyTasks.CanRedo) { historyTasks.Redo(); }
                m_CalendarList.FinalizeDeSerialization(this);
                m_Skills.FinalizeDeSerialization(this);
                m_Groups.FinalizeDeSerialization(this);
                m_Resources.FinalizeDeSerialization(this);
                m_Tasks.FinalizeDeSerialization(this);
                SetupCollectionEvents();
                RebuildSelectedItems();
                // As in Undo, the view settings are restored only after the collections are
                // finalized and the selection rebuilt. The key lookup therefore searches the final
                // collections.
                if (historyGantt.CanRedo) { historyGantt.Redo(); GetGanttHistoryProxyValues(); }

                if (m_ViewMode == ViewModes.Standard)
                {
                    CalcParams();
                    Invalidate();
                }
                else
                {
                    CreateResourceBars();
                }
                ResumeItemLayout();
                Refresh();
                Cursor.Current = Cursors.Default;
            }
            RaiseItemsChanged();
            if (UndoRedoCalled != null) { UndoRedoCalled(this, EventArgs.Empty); }
            if (ViewModeChanged != null && m_ViewMode != oldViewMode) { ViewModeChanged(this, EventArgs.Empty); }
        }

        /// <summary>
        /// Isolated counterpart of Redo. It skips the AllowEdit and CanRedo checks and calls
        /// RedoIsolated on every stack unconditionally. It does not raise UndoRedoCalled. The
        /// finalize order here starts with skills rather than calendars.
        /// </summary>
        internal void RedoIsolated()
        {
            ViewModes oldViewMode = m_ViewMode;
            lock (LockMomentum)
            {
                Cursor.Current = Cursors.WaitCursor;
                SuspendItemLayout();
                ResetRowIndexCache();
                historySkills.RedoIsolated();
                historyCalendars.RedoIsolated();
                historyGroups.RedoIsolated();
                historyResources.RedoIsolated();
                historyTasks.RedoIsolated();
                m_Skills.FinalizeDeSerialization(this);
                m_CalendarList.FinalizeDeSerialization(this);
                m_Groups.FinalizeDeSerialization(this);
                m_Resources.FinalizeDeSerialization(this);
                m_Tasks.FinalizeDeSerialization(this);
                SetupCollectionEvents();
                RebuildSelectedItems();
                // The proxy is always read back here, even though the CanRedo guard used in Redo
                // is absent.
                historyGantt.RedoIsolated(); GetGanttHistoryProxyValues();

                if (m_ViewMode == ViewModes.Standard)
                {
                    CalcParams();
                    Invalidate();
                }
                else
                {
                    CreateResourceBars();
                }
                ResumeItemLayout();
                Refresh();
                Cursor.Current = Cursors.Default;
            }
            RaiseItemsChanged();
            if (ViewModeChanged != null && m_ViewMode != oldViewMode) { ViewModeChanged(this, EventArgs.Empty); }
        }

        [Browsable(false)]
        public bool CanUndo
        {
            get
            {
                // True if any one of the six stacks can step back. HistorySetUndoPoint pushes all
                // six together, so in normal use they move in step.
                return (
                    historyTasks.CanUndo ||
                    historyGroups.CanUndo ||
                    historyResources.CanUndo ||
                    historySkills.CanUndo ||
                    historyCalendars.CanUndo ||
                    historyGantt.CanUndo);
            }
        }

        [Browsable(false)]
        public bool CanRedo
        {
            get
            {
                return (
                    historyTasks.CanRedo ||
                    historyGroups.CanRedo ||
                    historyResources.CanRedo ||
                    historySkills.CanRedo ||
                    historyCalendars.CanRedo ||
                    historyGantt.CanRedo);
            }
        }

        /// <summary>
        /// Copies the live view state into m_GanttHistory, the object the gantt memento snapshots.
        /// The last selected item is stored by its key, not by reference, so it can be resolved
        /// again against whatever collections exist after a restore.
        /// </summary>
        private void SetGanttHistoryProxyValues()
        {
            m_GanttHistory.StartDate = this.StartDate;
            m_GanttHistory.EndDate = this.EndDate;
            m_GanttHistory.ScrollYValue = vScrollBar.Value;
            m_GanttHistory.ViewMode = this.m_ViewMode;
            m_GanttHistory.Granularity = this.m_Granularity;
            if (m_LastSelectedItem == null)
            {
                m_GanttHistory.LastSelectedItemKey = null;
            }
            else
            {
                m_GanttHistory.LastSelectedItemKey = m_LastSelectedItem.Key;
            }
            // Capturing the modified flag lets Undo and Redo put the dirty state back as well.
            m_GanttHistory.Modified = bModified;
        }

        /// <summary>
        /// Reverse of SetGanttHistoryProxyValues. The fields are assigned directly rather than
        /// through properties. Any exception ends the method silently, and the fields assigned up
        /// to that point keep their new values.
        /// </summary>
        private void GetGanttHistoryProxyValues()
        {
            try
            {
                m_Granularity = m_GanttHistory.Granularity;
                m_StartDate = m_GanttHistory.StartDate;
                m_EndDate = m_GanttHistory.EndDate;
                m_ViewMode = m_GanttHistory.ViewMode;

                // A null or empty stored key leaves m_LastSelectedItem as it was. A non-empty key
                // is looked up in tasks first, then groups, and the field is cleared only when
                // neither contains it.
                if (!String.IsNullOrEmpty(m_GanttHistory.LastSelectedItemKey))
                {
                    if (m_Tasks.ContainsKey(m_GanttHistory.LastSelectedItemKey))
                    {
                        m_LastSelectedItem = m_Tasks.FindItemByKey(m_GanttHistory.LastSelectedItemKey);
                    }
                    else if (m_Groups.ContainsKey(m_GanttHistory.LastSelectedItemKey))
                    {
                        m_LastSelectedItem = m_Groups.FindItemByKey(m_GanttHistory.LastSelectedItemKey);
                    }
                    else
                    {
                        m_LastSelectedItem = null;
                    }
                }

                // Layout and the scroll range are recomputed before the clamp, so the bounds
                // reflect the restored data.
                CalcParams(true);
                SetupVScrollBar(false);
                // The stored offset is clamped to the scrollable range. For example, Minimum 0,
                // Maximum 500, LargeChange 100 and a stored 450 give Min(400, 450) = 400, then
                // Max(0, 400) = 400.
                vScrollBar.Value = Math.Max(vScrollBar.Minimum,
                    Math.Min(vScrollBar.Maximum - vScrollBar.LargeChange, m_GanttHistory.ScrollYValue));
                bModified = m_GanttHistory.Modified;
            }
            catch { }
        }

        /// <summary>
        /// Call this before a change so that Undo can return to the state before it. A
        /// BeforeAddHistoryUndoPoint handler can cancel the whole snapshot.
        /// </summary>
        public void HistorySetUndoPoint()
        {
            if (this.BeforeAddHistoryUndoPoint != null) 
            { 
                GanttCancelEventArgs e = new GanttCancelEventArgs();
                this.BeforeAddHistoryUndoPoint(this,e);           
                if (e.Cancel) { return; }
            }
            lock (LockMomentum)
            {
                // The proxy is refreshed first so the gantt memento captures the current view
                // state.
                SetGanttHistoryProxyValues();
                historyGantt.Do(new GanttHistoryProxyMemento(m_GanttHistory));
                historyTasks.Do(new TaskItemCollectionMemento(m_Tasks));
                historyGroups.Do(new GroupItemCollectionMemento(m_Groups));
                historyResources.Do(new ResourceItemCollectionMemento(m_Resources));
                historySkills.Do(new SkillItemCollectionMemento(m_Skills));
                historyCalendars.Do(new CalendarItemCollectionMemento(m_CalendarList));
            }
            if (HistoryChanged != null) { HistoryChanged(this, EventArgs.Empty); }
        }

        /// <summary>
        /// Stores snapshots through DoIsolated on each stack. There is no cancel event and no
        /// HistoryChanged notification, unlike HistorySetUndoPoint.
        /// </summary>
        internal void HistorySetIsolated()
        {
            lock (LockMomentum)
            {
                SetGanttHistoryProxyValues();
                historyGantt.DoIsolated(new GanttHistoryProxyMemento(m_GanttHistory));
                historyTasks.DoIsolated(new TaskItemCollectionMemento(m_Tasks));
                historyGroups.DoIsolated(new GroupItemCollectionMemento(m_Groups));
                historyResources.DoIsolated(new ResourceItemCollectionMemento(m_Resources));
                historySkills.DoIsolated(new SkillItemCollectionMemento(m_Skills));
                historyCalendars.DoIsolated(new CalendarItemCollectionMemento(m_CalendarList));
            }
        }

        /// <summary>
        /// Refreshes the proxy from the live control and then calls SetUndoFromIsolated on every
        /// stack. Unlike HistorySetIsolated, it raises HistoryChanged.
        /// </summary>
        internal void HistorySetUndoPointFromIsolated()
        {
            lock (LockMomentum)
            {
                SetGanttHistoryProxyValues();
                historyGantt.SetUndoFromIsolated();
                historyTasks.SetUndoFromIsolated();
                historyGroups.SetUndoFromIsolated();
                historyResources.SetUndoFromIsolated();
                historySkills.SetUndoFromIsolated();
                historyCalendars.SetUndoFromIsolated();
            }
            if (HistoryChanged != null) { HistoryChanged(this, EventArgs.Empty); }
        }

        /// <summary>
        /// Clears the isolated state of all six stacks and raises no event.
        /// </summary>
        internal void HistoryClearIsolated()
        {
            lock (LockMomentum)
            {
                historyGantt.ClearIsolated();
                historyTasks.ClearIsolated();
                historyGroups.ClearIsolated();
                historyResources.ClearIsolated();
                historySkills.ClearIsolated();
                historyCalendars.ClearIsolated();
            }
        }

        /// <summary>
        /// Empties all six stacks together, so CanUndo and CanRedo are both false afterwards.
        /// </summary>
        public void HistoryClear()
        {
            lock (LockMomentum)
            {
                historyTasks.Clear();
                historyGroups.Clear();
                historyResources.Clear();
                historySkills.Clear();
                historyCalendars.Clear();
                historyGantt.Clear();
            }
            if (HistoryChanged != null) { HistoryChanged(this, EventArgs.Empty); }
        }
        #endregion

        #region more public interface implementation

        //used for serializer in UndoRedo operations
        [Browsable(false),EditorBrowsable(EditorBrowsableState.Never)]
        TaskItemCollection ITaskItemCollectionOwner.TaskItemCollection
        {
            // The setter only assigns the field. Event wiring for a collection set this way comes
            // from the SetupCollectionEvents call in Undo and Redo.
            get { return m_Tasks; }
            set { m_Tasks = value; }
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        GroupItemCollection IGroupItemCollectionOwner.GroupItemCollection
        {
            get { return m_Groups; }
            set { m_Groups = value; }
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        ResourceItemCollection IResourceItemCollectionOwner.ResourceItemCollection
        {
            get { return m_Resources; }
            set { m_Resources = value; }
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        SkillItemCollection ISkillItemCollectionOwner.SkillItemCollection
        {
            get { return m_Skills; }
            set { m_Skills = value; }
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        Calendars.CalendarCollection ICalendarItemCollectionOwner.CalendarItemCollection
        {
            get { return m_CalendarList; }
            set { m_CalendarList = value; }
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        GanttHistoryProxy IGanttHistoryProxyOwner.GanttHistoryProxy
        {
            // Reading the proxy through this interface first refreshes it from the live control,
            // so the caller gets the current view state rather than the last snapshot.
            get { SetGanttHistoryProxyValues(); return m_GanttHistory; }
            set { m_GanttHistory = value; }
        }

        /// <summary>
        /// Opens the matching modal edit dialog for a task, resource or group; a null item does
        /// nothing. Item types other than these three create no dialog. ItemsChanged is raised only
        /// when the dialog closes with OK.
        /// </summary>
        public void EditItem(GanttItem item)
        {
            if (item != null)
            {
                // The clicked item is kept so that EnsureItemVisible scrolls to the row the user
                // actually clicked.
                GanttItem parent = item;
                // In resource view a non-header task row is a resource bar, so its key is looked
                // up in m_Tasks to edit the underlying task.
                if (item.ItemType == GanttItemType.TaskItem && m_ViewMode == ViewModes.Resources && !((TaskItem)item).IsResourceHeaderItem)
                {
                    item = m_Tasks.FindItemByKey(item.Key);
                }
                Cursor = Cursors.WaitCursor;
                EditFormBase editForm = null;
                switch (item.ItemType)
                {
                    case GanttItemType.TaskItem:
                        // A resource header row edits its parent resource instead of itself.
                        if (((TaskItem)item).IsResourceHeaderItem)
                        {
                            editForm = new ResourceEditDialog();
                            editForm.Edit(this, (ResourceItem)item.ParentItem);
                        }
                        else
                        {
                            editForm = new TaskEditDialog();
                            editForm.Edit(this, (TaskItem)item);
                        }
                        break;
                    case GanttItemType.ResourceItem:
                        editForm = new ResourceEditDialog();
                        editForm.Edit(this, (ResourceItem)item);
                        break;
                    case GanttItemType.GroupItem:
                        editForm = new GroupEditDialog();
                        editForm.Edit(this, (GroupItem)item);
                        break;
                }
                if (editForm != null)
                {
                    editForm.ShowDialog(this);
                    if (editForm.OkPressed)
                    {
                        this.EnsureItemVisible(parent);
                        this.RaiseItemsChanged();
                    }
                    // The dialog is disposed whether or not OK was pressed.
                    editForm.Dispose();
                    editForm = null;
                }

                Cursor = Cursors.Default;
            }
        }

        public void ShowProjectSettingsDialog()
        {
            Cursor.Current = Cursors.WaitCursor;
            // The dialog edits m_Project in place. It is shown modally and disposed when it
            // closes.
            ProjectSettingsDialog f = new ProjectSettingsDialog();
            f.Edit(this, m_Project);
            f.ShowDialog(this);
            f.Dispose();
        }

        public void ShowCalendarListDialog()
        {
            Cursor.Current = Cursors.WaitCursor;
            CalendarListDialog f = new CalendarListDialog();
            f.Edit(this);
            f.ShowDialog(this);
            f.Dispose();
        }
        #endregion

        #region date coordinate calculation

        //returns the x coordinate for a given date
        public int Date2x(DateTime dt)
        {
            // Measured from m_StartDate and truncated toward zero. For example, a date 2.5 days
            // after the start at 20 pixels per day gives 50. Dates before the start give negative
            // values.
            return (int)(dt.Subtract(m_StartDate).TotalDays * PixelsPerDay);
        }

        //returns the date for a given x coordinate
        public DateTime x2Date(int x)
        {
            // Inverse of Date2x: x = 50 at 20 pixels per day gives the start plus 2.5 days. The
            // truncation in Date2x means a round trip can lose up to one pixel of time.
            return m_StartDate.AddDays((double)x / PixelsPerDay);
        }
        #endregion

        #region Printing

        /// <summary>
        /// Get the printHelper class for printing
        /// </summary>
        [Browsable(false)]
        public PrintHelper Printing
        {
            get { return m_Printing; }
        }

        public void SetTaskDatesToGranularity()
        {
            // With no tasks it returns before suspending layout. Otherwise every task date is
            // snapped, then dependent positions are updated through AutoMoveItemsUpdate.
            if (m_Tasks.Count == 0) { return; }
            SuspendItemLayout();
            m_Tasks.SetTaskDatesToGranularity();
            AutoMoveItemsUpdate();
            ResumeItemLayout();
        }


        /// <summary>
        /// returns width that would be needed to draw between Min and Max Date
        /// </summary>
        public Int32 TotalWidth()
        {
            int w = 0;
            // MinValue/MaxValue act as "no task dates" markers. In that case the width falls back
            // to the visible start/end span.
            if (m_MaxDate == DateTime.MinValue || m_MinDate == DateTime.MaxValue)
            {
                w = (int)((m_EndDate - m_StartDate).TotalDays * PixelsPerDay);
            }
            else
            {
                w = (int)((m_MaxDate - m_MinDate).TotalDays * PixelsPerDay);
            }

            // When labels are drawn, the width becomes the pixel extent of the visible bars plus
            // their label text, measured with each item's own font.
            if (m_ItemTextDisplay != ItemTextDisplayModes.None)
            {
                // minLeft tracks the leftmost bar edge and maxRight the furthest right edge of a
                // bar plus its label. Bars at 100 (width 50) and 300 (width 80, label 40) give
                // 420 - 100 = 320.
                int minLeft = Int32.MaxValue, maxRight = Int32.MinValue;
                int itemWidth = 0;
                String s;
                using (Graphics g = CreateGraphics())
                {
                    if (m_ViewMode == ViewModes.Standard)
                    {
                        foreach (TaskItem item in m_Tasks)
                        {
                            if (item.IsVisibleExpanded && item.RowIndex >= 0 && item.StartDate != DateTime.MaxValue)
                            {
                                if (item.Bounds.Left < minLeft) { minLeft = item.Bounds.Left; }
                                itemWidth = item.Bounds.Width;
                                // Resource header rows contribute only their bar width; their
                                // label is not measured.
                                if (!item.IsResourceHeaderItem)
                                {
                                    s = GetItemDisplayText(item);
                                    if (!String.IsNullOrEmpty(s))
                                    {
                                        itemWidth += (int)g.MeasureString(s, item.FormatStyle.ForegroundStyle.Font).Width;
                                    }
                                }
                                if ((itemWidth + item.Bounds.Left) > maxRight) { maxRight = itemWidth + item.Bounds.Left; }
                            }
                        }

                        // Groups go through the same filter and measurement as tasks, and their
                        // label is always measured.
                        foreach (GroupItem item in m_Groups)
                        {
                            if (item.IsVisibleExpanded && item.RowIndex >= 0 && item.StartDate != DateTime.MaxValue)
                            {
                                if (item.RowIndex >= 0 && item.Bounds.Left < minLeft) { minLeft = item.Bounds.Left; }
                                itemWidth = item.Bounds.Width;
                                s = GetItemDisplayText(item);
                                if (!String.IsNullOrEmpty(s))
                                {
                                    itemWidth += (int)g.MeasureString(s, item.FormatStyle.ForegroundStyle.Font).Width;
                                }
                                if ((itemWidth + item.Bounds.Left) > maxRight) { maxRight = itemWidth + item.Bounds.Left; }
                            }
                        }
                    }
                    else
                    {
                        // In resource view only the generated resource bars are measured, and
                        // groups are not scanned.
                        foreach (TaskItem item in m_ResourceBars)
                        {
                            if (item.IsVisibleExpanded && item.RowIndex >= 0 && item.StartDate != DateTime.MaxValue)
                            {
                                if (item.Bounds.Left < minLeft) { minLeft = item.Bounds.Left; }
                                itemWidth = item.Bounds.Width;
                                if (!item.IsResourceHeaderItem)
                                {
                                    s = GetItemDisplayText(item);
                                    if (!String.IsNullOrEmpty(s))
                                    {
                                        itemWidth += (int)g.MeasureString(s, item.FormatStyle.ForegroundStyle.Font).Width;
                                    }
                                }
                                if ((itemWidth + item.Bounds.Left) > maxRight) { maxRight = itemWidth + item.Bounds.Left; }
                            }
                        }
                    }
                }

                // If no item passed the filters, the date-based width from above is kept.
                if (minLeft != Int32.MaxValue && maxRight != Int32.MinValue)
                {
                    w = maxRight - minLeft;
                }
            }
            return w;
        }

        public Int32 TotalHeight()
        {
            // Subtracting the scroll offset means a zero offset, as GetBitmap sets when trimming,
            // yields the full bar area height.
            return m_BarAreaHeight - ScrollOffsetY;
        }

        /// <summary>
        /// Create a quick bitmap of the data with some default margins.
        /// </summary>
        public Bitmap GetBitmap()
        {
            // Defaults: 40 px left and right, 0 top, 16 bottom, no horizontal offset, trimmed to
            // the task dates.
            return GetBitmap(new System.Drawing.Printing.Margins(40, 40, 0, 16), 0);
        }

        /// <summary>
        /// Create a quick bitmap of the data. The horizontal area is limited to dates.
        /// </summary>
        public Bitmap GetBitmap(System.Drawing.Printing.Margins margins, int OffsetX)
        {
            return GetBitmap(margins, OffsetX, true, 0);
        }

        /// <summary>
        /// Create a quick bitmap of the data.
        /// </summary>
        /// <param name="TrimToData">true to crop the date area to the task dates, false to use the gantt dates</param>
        /// <param name="NoTrimmingHeight">if TrimToData is disabled, a nonzero value overwrites the calculated height (tasks+margins)</param>
        public Bitmap GetBitmap(System.Drawing.Printing.Margins margins, int OffsetX, bool TrimToData, int NoTrimmingHeight)
        {
            Helpers.CursorWait();
            CalcParams(true);
            // When trimming is requested and no task dates exist, it returns null before layout is
            // suspended.
            if ((m_MinDate == DateTime.MaxValue || m_MaxDate == DateTime.MinValue) & TrimToData) { return null; }

            // The left margin is converted to days so the start date can be moved back by that
            // much. A 40 px margin at 20 pixels per day moves it back 2 days.
            double daysbefore = margins.Left / PixelsPerDay;
            int w = 0;
            int h = 0;

            SuspendItemLayout();

            DateTime oldStartDate = m_StartDate;
            DateTime oldEndDate = m_EndDate;
            int oldOffsetY = ScrollOffsetY;

            Bitmap bmp;
            if (TrimToData)
            {
                ScrollOffsetY = 0;
                if (m_MinDate != DateTime.MaxValue) { m_StartDate = m_MinDate.AddDays(-daysbefore); }
                // The end date is shifted by the same number of days so the visible span keeps its
                // length.
                double daysdiff = (m_StartDate - oldStartDate).TotalDays;
                m_EndDate = m_EndDate.AddDays(daysdiff);
                // The width is the data extent plus both margins plus OffsetX. The height uses
                // only the bottom margin; the top margin is not added.
                w = TotalWidth() + (margins.Left + margins.Right) + OffsetX;
                h = TotalHeight() + margins.Bottom;
            }
            else
            {
                // Untrimmed output spans the control's current start/end dates.
                w = (int)((m_EndDate - m_StartDate).TotalDays * PixelsPerDay) + (margins.Left + margins.Right) + OffsetX;
                if (NoTrimmingHeight == 0)
                {
                    h = TotalHeight() + margins.Bottom;
                }
                else
                {
                    h = NoTrimmingHeight;
                }
            }

            bmp = null;
            try
            {
                // The Bitmap constructor throws when the size is invalid or too large. The error
                // is shown, bmp stays null, and null is returned after the view state is restored.
                bmp = new Bitmap(w, h);
            }
            catch (Exception e)
            {
                Helpers.CursorDefault();
                Helpers.ErrMsgBox(e.Message);
                if (bmp != null)
                {
                    bmp.Dispose();
                    bmp = null;
                }
            }

            if (bmp != null)
            {
                using (Graphics g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.White);
                    Rectangle rect = new Rectangle(OffsetX, 0, w, h);
                    DrawGraphics(g, rect, true);
                }
            }
            // The dates and scroll offset are restored so that exporting leaves the on-screen view
            // unchanged.
            m_StartDate = oldStartDate;
            m_EndDate = oldEndDate;
            ScrollOffsetY = oldOffsetY;
            ResumeItemLayout();
            Helpers.CursorDefault();
            return bmp;
        }

        #endregion

        /// <summary>
        /// Needs at least two tasks; otherwise it shows a message and returns. The undo point is
        /// taken before aligning, so one Undo reverts the alignment. Resource bars are rebuilt
        /// because they are derived from the task dates.
        /// </summary>
        public void AlignProjectASAP()
        {
            if (m_Tasks.Count < 2)
            {
                Helpers.ErrMsgBox(Ixdaza.Gantt.Properties.Resources.Message_AlignProjectTaskCount);
                return;
            }
            Helpers.CursorWait();
            HistorySetUndoPoint();
            LayoutLogic.AlignProjectASAP();
            if (m_ViewMode == ViewModes.Resources) { CreateResourceBars(); }
            Helpers.CursorDefault();
        }

        /// <summary>
        /// Recalculates every task with layout suspended, so the display updates once afterwards.
        /// </summary>
        public void RecalculateTasks()
        {
            SuspendItemLayout();
            m_Tasks.Recalculate(true);
            ResumeItemLayout();
        }

        // cut&paste

        private bool HasSelectedItems
        {
            // Standard view checks m_SelectedItems; other views use the resource selection
            // instead.
            get
            {
                if (m_ViewMode == ViewModes.Standard)
                {
                    return (m_SelectedItems.Count > 0);
                }
                else
                {
                    return (HasSelectedResources);
                }
            }
        }

        /// <summary>
        /// True if SelectAll command can be performed
        /// </summary>
        [Browsable(false)]
        public bool CanSelectAll
        {
            get
            {
                // A non-negative maximum row index means at least one row exists to select.
                return (m_AllowEdit && m_MaxRowIndex >= 0);
            }
        }

        /// <summary>
        /// True if InverseSelection command can be performed
        /// </summary>
        [Browsable(false)]
        public bool CanInverseSelection
        {
            get
            {
                return (m_AllowEdit && HasSelectedItems);
            }
        }

        /// <summary>
        /// True if Cut command can be performed
        /// </summary>
        [Browsable(false)]
        public bool CanCut
        {
            get
            {
                return (m_AllowEdit && m_AllowItemDelete && HasSelectedItems);
            }
        }

        /// <summary>
        /// True if Copy command can be performed.
        /// </summary>
        [Browsable(false)]
        public bool CanCopy
        {
            get
            {
                // Unlike the other commands, Copy does not depend on AllowEdit, so it is available
                // on a read-only chart.
                return (HasSelectedItems);
            }
        }

        /// <summary>
        /// True if Paste command can be performed
        /// </summary>
        [Browsable(false)]
        public bool CanPaste
        {
            get
            {
                // This property reads the system clipboard each time it is evaluated.
                return (m_AllowEdit && m_AllowItemAddNew && ClipboardItemsAvailable());
            }
        }

        /// <summary>
        /// True if Delete command can be performed
        /// </summary>
        [Browsable(false)]
        public bool CanDelete
        {
            get
            {
                return (m_AllowEdit && m_AllowItemDelete && HasSelectedItems);
            }
        }

        /// <summary>
        /// Cut selected tasks to the clipboard. Returns number of cut tasks.
        /// </summary>
        public int Cut()
        {
            if (CanCut)
            {
                if (this.BeforeDelete != null) 
                {
                    GanttCancelEventArgs e = new GanttCancelEventArgs();
                    this.BeforeDelete(this, e); 
                    if (e.Cancel) { return 0; }
                }
                SetClipoardData();
                return DeleteSelectedItems();
            }
            return 0;
        }

        /// <summary>
        /// Copy selected tasks to the clipboard.
        /// </summary>
        public void Copy()
        {
            if (CanCopy)
            {
                SetClipoardData();
                // ItemsChanged is raised after copying even though no item was changed.
                RaiseItemsChanged();
            }
        }

        /// <summary>
        /// Paste tasks from the clipboard.
        /// </summary>
        public void Paste()
        {
            if (CanPaste)
            {
                // The undo point is set before the clipboard is read, so it exists even if the
                // paste then fails.
                HistorySetUndoPoint();
                GetClipboardData();
            }
        }

        /// <summary>
        /// Delete the selected Tasks from the Gantt. Returns number of deleted tasks.
        /// </summary>
        public int Delete()
        {
            // Same cancellation rule as Cut, but nothing is written to the clipboard.
            if (CanDelete)
            {
                if (this.BeforeDelete != null) 
                {
                    GanttCancelEventArgs e = new GanttCancelEventArgs();
                    this.BeforeDelete(this, e); 
                    if (e.Cancel) { return 0; }
                }
                return DeleteSelectedItems();
            }
            return 0;
        }

        /// <summary>
        /// Takes an undo point, then removes the selected items and returns how many were actually
        /// removed. Items whose DeletingItem handler cancels are skipped and not counted.
        /// AfterDelete is raised even when nothing was removed.
        /// </summary>
        private int DeleteSelectedItems()
        {
            Helpers.CursorWait();
            HistorySetUndoPoint();
            int nr = 0;
            GanttItemCancelEventArgs e = null;

            if (m_ViewMode == ViewModes.Standard || m_DiagramType == DiagramTypes.ResourcePlan)
            {
                SuspendItemLayout();
                // The loop runs over a clone of the selection, so removing items does not disturb
                // the enumeration.
                foreach (GanttItem itm in SelectedItemsClone())
                {
                    if (this.DeletingItem != null) { e = new GanttItemCancelEventArgs(itm); this.DeletingItem(this, e); if (e.Cancel) { continue; } }
                    switch (itm.ItemType)
                    {
                        case GanttItemType.TaskItem:
                            if (((TaskItem)itm).IsResourceHeaderItem)
                            {
                                // A resource header row removes the resource that shares its key,
                                // if one exists.
                                ResourceItem res = m_Resources.FindItemByKey(itm.Key);
                                if (res != null) { m_Resources.Remove(res); }
                            }
                            else
                            {
                                // Each task that depended on the removed one drops that relation
                                // and takes over the removed task's own dependencies. For example,
                                // if C depends on B and B depends on A, deleting B leaves C
                                // depending on A.
                                foreach (TaskItem ti in m_Tasks)
                                {
                                    TaskRelation dr = ti.Dependencies.FindTask((TaskItem)itm);
                                    if (dr != null) { ti.Dependencies.Remove(dr); ti.Dependencies.AddRange(((TaskItem)itm).Dependencies); }
                                }
                                m_Tasks.Remove((TaskItem)itm);
                                // In a resource plan, positions are updated after each task
                                // removal as well as once after the loop.
                                if (m_DiagramType == DiagramTypes.ResourcePlan) { AutoMoveItemsUpdate(); }
                            }
                            break;
                        case GanttItemType.GroupItem:
                            m_Groups.Remove((GroupItem)itm);
                            break;
                        case GanttItemType.ResourceItem:
                            m_Resources.Remove((ResourceItem)itm);
                            break;
                    }
                    nr++;
                }
                m_LastSelectedItem = null;
                m_SelectedItems.Clear(false);
                ResetRowIndexCache();
                AutoMoveItemsUpdate();
                ResumeItemLayout();
            }
            else
            {
                SuspendItemLayout();
                // This branch removes items directly, without the dependency rewiring done above,
                // and it does not clear m_SelectedItems.
                foreach (GanttItem itm in SelectedResources)
                {
                    if (this.DeletingItem != null) { e = new GanttItemCancelEventArgs(itm); this.DeletingItem(this, e); if (e.Cancel) { continue; } }
                    switch (itm.ItemType)
                    {
                        case GanttItemType.TaskItem:
                            m_Tasks.Remove((TaskItem)itm);
                            break;
                        case GanttItemType.ResourceItem:
                            m_Resources.Remove((ResourceItem)itm);
                            break;
                        case GanttItemType.GroupItem:
                            m_Groups.Remove((GroupItem)itm);
                            break;
                    }
                    nr++;
                }
                m_LastSelectedItem = null;
                ResetRowIndexCache();
                AutoMoveItemsUpdate();
                // Resource bars are generated from tasks and resources, so they are rebuilt after
                // the removals.
                if (m_ViewMode == ViewModes.Resources) { CreateResourceBars(); }
                ResumeItemLayout();
            }


            Helpers.CursorDefault();
            if (this.AfterDelete != null)
            {
                this.AfterDelete(this);
            }
            return nr;
        }

        #region clipboard functions

        /// <summary>
        /// Return true if the clipboard contains gantt item data
        /// </summary>
        [UIPermissionAttribute(SecurityAction.Demand, Clipboard=UIPermissionClipboard.AllClipboard)]
        private bool ClipboardItemsAvailable()
        {
            // Any exception from clipboard access is treated as "no gantt data", so callers just
            // see false.
            try
            {
                return Clipboard.ContainsData(ItemsClipboardFormat);
            }
            catch (Exception) { }
            return false;
        }

        /// <summary>
        /// Set the internal gantt clipboard to the string
        /// </summary>
        [UIPermissionAttribute(SecurityAction.Demand, Clipboard=UIPermissionClipboard.AllClipboard)]
        private void SetClipoardData()
        {
            // Serializes the selection to XML through the adapter, using the selected items in
            // standard view or resource plans and the selected resources otherwise. An empty
            // result leaves the clipboard untouched.
            Helpers.CursorWait();      
            XMLClipboardAdapter adapter = new XMLClipboardAdapter(this);
            adapter.ViewMode = m_ViewMode;
            if (m_ViewMode == ViewModes.Standard || m_DiagramType == DiagramTypes.ResourcePlan)
            {
                adapter.AddGanttItemCollection(this.m_SelectedItems);
            }
            else
            {
                adapter.AddGanttItemCollection(this.SelectedResources);
            }
            string s = adapter.GetXML();

            if (!String.IsNullOrEmpty(s))
            {
                try
                {
                    // The clipboard is cleared and, after a 100 ms pause, filled under the
                    // control's own format. A failure is reported in a message box rather than
                    // thrown.
                    Clipboard.Clear();
                    System.Threading.Thread.Sleep(100);
                    Clipboard.SetData(ItemsClipboardFormat, s);
                }
                catch (Exception e)
                {
                    Helpers.CursorDefault();
                    Helpers.ErrMsgBox(e.Message);
                }
                finally { Helpers.CursorDefault(); }
            }
            
        }

        /// <summary>
        /// Pastes the contents of the internal gantt clipboard to the gantt.
        /// </summary>
        [UIPermissionAttribute(SecurityAction.Demand, Clipboard = UIPermissionClipboard.AllClipboard)]
        private void GetClipboardData()
        {
            if (!ClipboardItemsAvailable()) { return; }
            Helpers.CursorWait();  
            

            try
            {
                // SetXML returns the adapter that performs the paste, which is why the result is
                // cast and used instead of the first instance.
                string s = (String)Clipboard.GetData(ItemsClipboardFormat);
                XMLClipboardAdapter initialAdapter = new XMLClipboardAdapter(this);
                XMLClipboardAdapter adapter = (XMLClipboardAdapter)initialAdapter.SetXML(s);
                adapter.CopyOfPrefixString = Ixdaza.Gantt.Properties.Resources.CopyOfPrefixString;
                adapter.PasteClipboardData(this);
            }
            catch (Exception e)
            {
                Helpers.CursorDefault();
                Helpers.ErrMsgBox(e.Message);
            }
            finally { Helpers.CursorDefault(); RebuildSelectedItems(); this.RaiseItemsChanged(); }
        }
        #endregion

        #region Solver

        /// <summary>
        /// Open the solverDialog
        /// </summary>
        public void ShowSolveDialog()
        {
            // The solver dialog gets this control, runs modally, and is disposed when it closes.
            Solver.SolverDialog dlg = new Solver.SolverDialog(this);
            dlg.ShowDialog(this);
            dlg.Dispose();
        }
        #endregion

        #region statusevent

        private void RaiseShowStatus(string StatusText)
        {
            // The shorter overloads default ShowCursor to false and Level to 0.
            RaiseShowStatus(StatusText, false, 0);
        }
        private void RaiseShowStatus(string StatusText, bool ShowCursor)
        {
            RaiseShowStatus(StatusText, ShowCursor, 0);
        }
        private void RaiseShowStatus(string StatusText, bool ShowCursor, int Level)
        {
            if (ShowStatus != null)
            {
                // The cursor flag is passed on only when the text is non-empty. StatusText.Length
                // is read only when ShowCursor is true.
                ShowStatus(this, new GanttStatusEventArgs(StatusText, ShowCursor && (StatusText.Length > 0), Level));
            }
        }
        #endregion

        #region search

        /// <summary>
        /// The same SearchSettings instance lives for the control's lifetime. ClearData only resets
        /// its last row index and search string.
        /// </summary>
        [Browsable(false)]
        public Ixdaza.Gantt.Search.SearchSettings SearchSettings { get { return m_SearchSettings; } }

        #endregion
    }
}
