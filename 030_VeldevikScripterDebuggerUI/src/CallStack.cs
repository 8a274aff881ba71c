/*
 * Lists the frames given to SetFrames and switches the debugger to a frame on a double click, on
 * Return, or through TrySwitchToTopUserStackFrame. The frames field keeps the array for finding
 * the first user-code frame. Each list item holds its frame in Tag, which is used for selection.
 * The Debugger setter moves the DebuggingStopped and ExecutionResumed subscriptions to the new
 * debugger, and either event empties both the array and the list. Frames not marked as user code
 * are drawn in the gray text colour.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// A control showing the call stack of the stopped script; a double click switches the
    /// debugger to that frame.
    /// </summary>
    [ToolboxItem(true)]
    public class CallStack : UserControl
    {
        private readonly ListView framesListView;
        private IScriptDebuggerBase debugger;
        /// <summary>
        /// Never null: it starts empty, SetFrames replaces null with an empty array, and clearing
        /// resets it to an empty array.
        /// </summary>
        private StackFrame[] frames = new StackFrame[0];

        public CallStack()
        {
            framesListView = new ListView
            {
                Dock = DockStyle.Fill,
                View = View.Details,
                FullRowSelect = true,
                HideSelection = false,
                MultiSelect = false,
            };
            framesListView.Columns.Add("Name", 260);
            framesListView.Columns.Add("File", 200);
            framesListView.Columns.Add("Line", 60);
            framesListView.DoubleClick += (o, e) => SwitchToFrame(SelectedFrame);
            framesListView.KeyDown += (o, e) =>
            {
                if (e.KeyCode == Keys.Return)
                    SwitchToFrame(SelectedFrame);
            };
            Controls.Add(framesListView);
        }

        /// <summary>
        /// Occurs when a frame is double-clicked.
        /// </summary>
        public event EventHandler<CallStackClickEventArgs> CallStackClick;

        /// <summary>
        /// Occurs when new frames are shown.
        /// </summary>
        public event EventHandler FramesChanged;

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IScriptDebuggerBase Debugger
        {
            get { return debugger; }
            set
            {
                // Returning on the same debugger avoids subscribing twice; the old debugger is
                // unsubscribed first so that its events no longer clear this list.
                if (debugger == value)
                    return;
                if (debugger != null)
                {
                    debugger.DebuggingStopped -= Debugger_Cleared;
                    debugger.ExecutionResumed -= Debugger_Cleared;
                }
                debugger = value;
                if (debugger != null)
                {
                    debugger.DebuggingStopped += Debugger_Cleared;
                    debugger.ExecutionResumed += Debugger_Cleared;
                }
            }
        }

        public StackFrame SelectedFrame =>
            framesListView.SelectedItems.Count == 0 ? null : framesListView.SelectedItems[0].Tag as StackFrame;

        /// <summary>
        /// Shows the frames, the innermost first.
        /// </summary>
        public void SetFrames(StackFrame[] frames)
        {
            // Both the array and the rows are replaced together, so TrySwitchToTopUserStackFrame
            // can find a row for any frame it picks from the array.
            this.frames = frames ?? new StackFrame[0];
            framesListView.BeginUpdate();
            framesListView.Items.Clear();
            foreach (var frame in this.frames)
            {
                var item = new ListViewItem(frame.Name) { Tag = frame, ToolTipText = frame.File };
                // File and line columns stay blank for a frame with no file or no line value; the
                // tooltip holds the full file path.
                item.SubItems.Add(string.IsNullOrEmpty(frame.File) ? string.Empty : Path.GetFileName(frame.File));
                item.SubItems.Add(frame.Line.HasValue ? frame.Line.Value.ToString() : string.Empty);
                if (!frame.IsMyCode)
                    item.ForeColor = System.Drawing.SystemColors.GrayText;
                framesListView.Items.Add(item);
            }
            framesListView.EndUpdate();
            FramesChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Switches to the innermost frame of user code, if any.
        /// </summary>
        public bool TrySwitchToTopUserStackFrame()
        {
            // The array is innermost first, so this picks the innermost user-code frame: for
            // [library, user A, user B] it picks user A, and with no user code it returns false
            // without switching.
            var frame = frames.FirstOrDefault(f => f.IsMyCode);
            if (frame == null)
                return false;
            // The row is matched to the frame by reference through Tag and selected so the list
            // shows the current frame; the switch still happens when no row matches.
            var item = framesListView.Items.Cast<ListViewItem>().FirstOrDefault(i => i.Tag == frame);
            if (item != null)
                item.Selected = true;
            SwitchToFrame(frame);
            return true;
        }

        private void SwitchToFrame(StackFrame frame)
        {
            if (frame == null)
                return;
            // With no debugger the switch is skipped, but CallStackClick is still raised.
            debugger?.SwitchToStackFrame(frame);
            CallStackClick?.Invoke(this, new CallStackClickEventArgs { StackFrame = frame });
        }

        private void Debugger_Cleared(object sender, EventArgs e)
        {
            // Stopping or resuming makes the frames out of date, so the array and the rows are
            // both dropped; FramesChanged is not raised for this clearing.
            frames = new StackFrame[0];
            framesListView.Items.Clear();
        }
    }
}
