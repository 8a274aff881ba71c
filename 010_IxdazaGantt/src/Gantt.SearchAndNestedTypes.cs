/*
 * Runs text searches over the chart's visible items and declares the control's event delegates and
 * public enums. It also forwards collection changes to the items-changed notification.
 * ShowSearchDialog lets the user edit the shared m_SearchSettings object and calls Search only
 * when the dialog is accepted. Search reads that object for the search string, the fields to match
 * and the position to resume from. It scans forward, wraps past the end, and stops at the first
 * match the ItemSelected handler does not cancel. SetupCollectionEvents has to run before
 * collection adds, deletes or resets can raise that notification.
 */
using Ixdaza.Gantt.Search;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Ixdaza.Gantt
{
    public sealed partial class Gantt : Control, ISupportInitialize, ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner, ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
    {
        /// <summary>
        /// The dialog gets the same settings object that Search reads afterwards, so a cancelled
        /// dialog leads to no search.
        /// </summary>
        public void ShowSearchDialog()
        {
            bool accepted = false;
            {
                SearchDialog formSearch = new SearchDialog(m_SearchSettings);
                accepted = DialogResult.OK == formSearch.ShowDialog(this);
                // A form shown with ShowDialog is not disposed when it closes, so it is disposed
                // here once its result has been read.
                formSearch.Dispose();
            }
            if (accepted)
            {
                Search();
            }
        }

        /// <summary>
        /// Scans the items in row order, starting just after the previous hit, and selects the
        /// first visible match. Index -1 means "before the first row". In the Gantt diagram the
        /// rows 0 to m_MaxRowIndex are read through ItemByRowIndex. In the resource plan the scan
        /// runs over a copy of the tasks sorted by row index.
        /// </summary>
        public void Search()
        {
            // With no search string the method returns at once and shows no status text and no
            // message.
            if (string.IsNullOrEmpty(m_SearchSettings.SearchString))
            {
                return;
            }
            RaiseShowStatus(Ixdaza.Gantt.Properties.Resources.SearchStatusText, true);
            // Clears the status text shown with the extra argument 1, where the wrap-around notice
            // is written later.
            RaiseShowStatus("", false, 1);
            // A stored position outside the current rows is reset to -1, so the scan starts at row
            // 0. For example, a stored 9 is reset when MaxRowIndex is now 5.
            if ((m_SearchSettings.LastRowIndex > MaxRowIndex) || (m_SearchSettings.LastRowIndex < -1))
            {
                m_SearchSettings.LastRowIndex = -1;
            }
            // i is the moving cursor and num is where the scan stops. With LastRowIndex 3 and
            // MaxRowIndex 5, rows 4 and 5 are checked, then i wraps to -1, then rows 0 to 3 are
            // checked. The previous hit is therefore matched again only if nothing else matches.
            int i = m_SearchSettings.LastRowIndex;
            int num = m_SearchSettings.LastRowIndex;
            bool flag = false;
            GanttItem ganttItem = null;
            List<TaskItem> list = null;
            // In the resource plan the start comes from the last selected item's position in the
            // sorted copy, and the stored LastRowIndex is overwritten. If that item is no longer
            // in the list, FindIndex gives -1 and the scan starts at the beginning.
            if (m_DiagramType == DiagramTypes.ResourcePlan)
            {
                list = new List<TaskItem>(m_Tasks);
                // Sorting makes the scan follow the visual row order instead of the collection
                // order.
                list.Sort(new TaskItemComparerByRowIndex());
                if (m_LastSelectedItem == null)
                {
                    i = -1;
                }
                else
                {
                    i = list.FindIndex((TaskItem t) => t.Key == m_LastSelectedItem.Key);
                }
                num = i;
            }
            // When the wrap sets i to -1 no item is checked on that pass. If num is also -1, the
            // loop ends after one full pass. An empty resource plan list therefore ends at once
            // without a match.
            do
            {
                i++;
                if (m_DiagramType == DiagramTypes.Gantt && i > m_MaxRowIndex)
                {
                    i = -1;
                    RaiseShowStatus(Ixdaza.Gantt.Properties.Resources.SearchPassedEnd, false, 1);
                }
                else if (m_DiagramType == DiagramTypes.ResourcePlan && i >= list.Count)
                {
                    i = -1;
                    RaiseShowStatus(Ixdaza.Gantt.Properties.Resources.SearchPassedEnd, false, 1);
                }
                else
                {
                    if (m_DiagramType == DiagramTypes.Gantt)
                    {
                        // A row can have no item. The null check below then skips it.
                        ganttItem = ItemByRowIndex(i);
                    }
                    else
                    {
                        ganttItem = list[i];
                    }
                    // Hidden items never match, even when their text would.
                    if (ganttItem != null && ganttItem.Visible)
                    {
                        // Each check is guarded by !flag, so once one field matches the remaining
                        // fields are not tested. CheckString decides how the text is compared.
                        if (!flag && m_SearchSettings.SearchInName && m_SearchSettings.CheckString(ganttItem.Text))
                        {
                            flag = true;
                        }
                        if (!flag && m_SearchSettings.SearchInDescription && m_SearchSettings.CheckString(ganttItem.Description))
                        {
                            flag = true;
                        }
                        if (!flag && m_SearchSettings.SearchInProperties && ganttItem.Properties != null)
                        {
                            // An empty filter-key list means every property value is searched.
                            // Otherwise only the listed keys are searched.
                            if (m_SearchSettings.SearchInPropertiesFilterKeys.Count == 0)
                            {
                                foreach (object obj in ganttItem.Properties.Values)
                                {
                                    // Null values are skipped, and other values are compared
                                    // through their ToString text.
                                    if (obj != null && m_SearchSettings.CheckString(obj.ToString()))
                                    {
                                        flag = true;
                                        break;
                                    }
                                }
                            }
                            else
                            {
                                foreach (string key in m_SearchSettings.SearchInPropertiesFilterKeys)
                                {
                                    // Filter keys that the item does not have are ignored.
                                    if (ganttItem.Properties.ContainsKey(key))
                                    {
                                        object obj = ganttItem.Properties[key];
                                        if (obj != null && m_SearchSettings.CheckString(obj.ToString()))
                                        {
                                            flag = true;
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                        // A handler that sets Cancel rejects this match, and the scan continues
                        // with the next item. If every match is cancelled, the loop returns to its
                        // start and the not-found message is shown.
                        if (flag && ItemSelected != null)
                        {
                            GanttItemCancelEventArgs e = new GanttItemCancelEventArgs(ganttItem);
                            ItemSelected(this, e);
                            if (e.Cancel)
                            {
                                flag = false;
                            }
                        }
                    }
                }
            }
            while (!flag && i != num);
            // Storing the cursor makes the next call continue after this hit. In the resource plan
            // this is an index into the sorted copy, and that path recomputes its start from
            // m_LastSelectedItem anyway.
            m_SearchSettings.LastRowIndex = i;
            if (m_DiagramType == DiagramTypes.ResourcePlan && list != null)
            {
                list.Clear();
            }
            if (flag)
            {
                // Layout is suspended while the selection is replaced, so it is updated once.
                // SelectNone leaves the found item as the only selection.
                SuspendItemLayout();
                SelectNone();
                SelectGanttItem(ganttItem);
                // The resource plan path uses this item to choose where the next search starts.
                m_LastSelectedItem = ganttItem;
                ResumeItemLayout();
                EnsureItemVisible(ganttItem);
                RaiseItemsChanged();
                RaiseShowStatus("");
                return;
            }
            RaiseShowStatus("");
            // Reached when the full cycle found no accepted match. The message includes the search
            // string.
            Helpers.InfoMsgBox(string.Format(Ixdaza.Gantt.Properties.Resources.SearchNotFound, m_SearchSettings.SearchString));
        }

        public void ResetSearch()
        {
            // Reset is handled by the settings object itself. Which values it restores depends on
            // that class.
            m_SearchSettings.Reset();
        }

        [Browsable(false)]
        public bool CanSearch
        {
            get
            {
                // The Tasks view counts tasks and groups, and every other view mode counts
                // resource bars. Search itself branches on m_DiagramType, not on the view mode.
                if (m_ViewMode == ViewModes.Tasks)
                {
                    return m_Tasks.Count + m_Groups.Count > 0;
                }
                return m_ResourceBars.Count > 0;
            }
        }

        [Browsable(false)]
        public bool CanSearchMore
        {
            get
            {
                // Also requires a non-empty search string, so the control must be searchable and a
                // previous search term must be set.
                return CanSearch && m_SearchSettings.SearchString.Length > 0;
            }
        }

        #region Events

        /// <summary>
        /// Handlers of the delegates that take cancel event arguments can veto the action by
        /// setting Cancel. ItemTooltipEventHandler returns the text to show.
        /// </summary>
        public delegate void ItemSelectedEventHandler(object sender, GanttItemCancelEventArgs e);
        public delegate void ItemClickEventHandler(object sender, GanttItemMouseEventArgs e);
        public delegate void ItemDoubleClickEventHandler(object sender, GanttItemMouseEventArgs e);
        public delegate string ItemTooltipEventHandler(object sender, GanttItemEventArgs e);
        public delegate void ItemHoverEventHandler(object sender, GanttItemEventArgs e);
        public delegate void MovingItemEventHandler(object sender, GanttItemEventArgs e);
        public delegate void AfterAddItem2GroupEventHandler(object sender, GanttItemTargetEventArgs e);
        public delegate void BeforeAddItem2GroupEventHandler(object sender, GanttItemTargetCancelEventArgs e);
        public delegate void AfterAddDependencyEventHandler(object sender, GanttItemTargetEventArgs e);
        public delegate void BeforeAddDependencyEventHandler(object sender, GanttItemTargetCancelEventArgs e);
        public delegate void AfterItemCollapseExpandEventHandler(object sender, GanttItemEventArgs e);
        public delegate void BeforeItemCollapseExpandEventHandler(object sender, GanttItemCancelEventArgs e);
        public delegate void AfterRemoveItemFromGroupEventHandler(object sender, GanttItemTargetEventArgs e);
        public delegate void BeforeRemoveItemFromGroupEventHandler(object sender, GanttItemTargetCancelEventArgs e);
        public delegate void AfterRemoveDependencyEventHandler(object sender, GanttItemTargetEventArgs e);
        public delegate void BeforeRemoveDependencyEventHandler(object sender, GanttItemTargetCancelEventArgs e);
        public delegate void AfterAddEventHandler(object sender, GanttItemEventArgs e);
        public delegate void BeforeAddEventHandler(object sender, GanttCancelEventArgs e);
        public delegate void DeletingItemEventHandler(object sender, GanttItemCancelEventArgs e);
        public delegate void BeforeDeleteEventHandler(object sender, GanttCancelEventArgs e);
        public delegate void AfterDeleteEventHandler(object sender);
        public delegate void BeforeResizingItemsEventHandler(object sender, GanttCancelEventArgs e);
        public delegate void BeforeMovingItemsEventHandler(object sender, GanttCancelEventArgs e);
        public delegate void BeforeAutoArrangeRowsEventHandler(object sender, GanttCancelEventArgs e);
        public delegate void BeforeAutoMoveItemsEventHandler(object sender, GanttCancelEventArgs e);
        public delegate void ShowStatusEventHandler(object sender, GanttStatusEventArgs e);
        public delegate void BeforeExpandAllEventHandler(object sender, GanttCancelEventArgs e);
        public delegate void BeforeCollapseAllEventHandler(object sender, GanttCancelEventArgs e);
        public delegate void BeforeHorizontalScrollEventHandler(object sender, GanttStartEndCancelEventArgs e);
        public delegate void AfterHorizontalScrollEventHandler(object sender, GanttHorizontalScrollEventArgs e);
        public delegate void BeforeAddHistoryUndoPointEventHandler(object sender, GanttCancelEventArgs e);
        public delegate void BeforeDrawItemEventHandler(object sender, GanttItemDrawEventArgs e);
        public delegate void AfterDrawItemEventHandler(object sender, GanttItemDrawEventArgs e);
        public delegate void BeforeDrawHeaderEventHandler(object sender, GanttDrawEventArgs e);
        public delegate void AfterDrawHeaderEventHandler(object sender, GanttDrawEventArgs e);
        public delegate void BeforeDrawRelationEventHandler(object sender, GanttRelationDrawEventArgs e);
        public delegate void AfterDrawRelationEventHandler(object sender, GanttRelationDrawEventArgs e);
        public delegate void ItemTextDisplayEventHandler(object sender, GanttItemTextEventArgs e);
        public delegate void SelectionChangedEventHandler(object sender);

        #endregion

        #region nested data types
        /// <summary>
        /// Only two distinct values exist here. Every other name is an alias, for example Months
        /// equals Minute. Comparisons and switches treat aliases as the same value, and ToString
        /// may print any of the names that share a value.
        /// </summary>
        public enum ZoomLevels
        {
            Granularity,
            Minute,
            SmartDayZoom = Granularity,
            Days = Granularity,
            Periods = Granularity,
            ZoomLevel_0 = Granularity,
            Low = Granularity,
            Months = Minute
        }
        /// <summary>
        /// None has the same value as Gantt, so a chart set to None takes the Gantt branches in
        /// Search.
        /// </summary>
        public enum DiagramTypes
        {
            Gantt,
            ResourcePlan,
            None = Gantt,
            GanttChart = Gantt,
            GanttDiagram = Gantt,
            TaskPlan = Gantt
        }
        /// <summary>
        /// FullRow has the same value as MultipleSelection and cannot be told apart from it.
        /// </summary>
        public enum SelectionModes
        {
            NoSelection,
            SingleSelection,
            MultipleSelection,
            None = NoSelection,
            FullRow = MultipleSelection
        }
        /// <summary>
        /// Only Tasks and Resources are distinct values. Any alias of Tasks makes CanSearch count
        /// tasks and groups.
        /// </summary>
        public enum ViewModes
        {
            Tasks,
            Resources,
            Standard = Tasks,
            Default = Tasks,
            Gantt = Tasks,
            GanttView = Tasks,
            GanttChart = Tasks,
            Normal = Tasks,
            Waterfall = Tasks,
            Tree = Tasks,
            Resource = Resources,
            ResourceChart = Resources,
            Classic = Resources,
            Graphic = Resources,
            TimeTableView = Resources,
            Project = Resources
        }
        public enum ResourceViewFilters
        {
            AllResources,
            AssignedResources
        }
        public enum BarStyles
        {
            Normal,
            Rounded,
            /// <summary>
            /// Box is an alias of Normal.
            /// </summary>
            Box = Normal
        }
        public enum ResourceBarDrawModes
        {
            Full,
            WorkingDays,
            WorkingHours,
            Auto
        }
        public enum ResourceBarStyleModes
        {
            KeepBarColor,
            UseDefaultBarStyle,
            UseResourceBarStyle
        }

        public enum TooltipDisplayOptions
        {
            None,
            Text,
            Description,
            TextAndDescription,
            TextAndDate,
            TextAndDateAndDescription,
            TextAndDateAndDescriptionAndDependencies,
            Custom
        }

        public enum ItemTextDisplayModes
        {
            None,
            Text,
            TextAndResources,
            Custom,
            /// <summary>
            /// OnBar is an alias of Text.
            /// </summary>
            OnBar = Text
        }

        private enum CalcResourceReturnTypes
        {
            cost,
            hours
        }

        #endregion 'nested data types

        #region "Initialization and Clean-Up"

        /// <summary>
        /// All five collections share one handler. Each call adds another subscription, so calling
        /// this twice would raise the notification twice per change.
        /// </summary>
        private void SetupCollectionEvents()
        {
            m_CalendarList.TrackChanges = true;
            m_Tasks.TrackChanges = true;
            m_Groups.TrackChanges = true;
            m_Resources.TrackChanges = true;
            m_Skills.TrackChanges = true;
            m_Resources.ListChanged += BaseItemCollection_ListChanged;
            m_Groups.ListChanged += BaseItemCollection_ListChanged;
            m_Tasks.ListChanged += BaseItemCollection_ListChanged;
            m_Skills.ListChanged += BaseItemCollection_ListChanged;
            m_CalendarList.ListChanged += BaseItemCollection_ListChanged;
        }

        private void BaseItemCollection_ListChanged(object sender, ListChangedEventArgs e)
        {
            // Only additions, deletions and resets raise the notification. Item property edits and
            // moves raise nothing here.
            if (e.ListChangedType == ListChangedType.ItemAdded || e.ListChangedType == ListChangedType.ItemDeleted
                || e.ListChangedType == ListChangedType.Reset)
            {
                RaiseItemsChanged();
            }
        }

        #endregion
    }
}
