/*
 * A list view of script threads with id, name and location columns. The owner fills it through
 * SetThreads, and a double click asks the debugger to activate the chosen thread. The list empties
 * when the attached debugger raises DebuggingStopped.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// A control listing the threads that run script code; a double click makes one the active
    /// thread.
    /// </summary>
    [ToolboxItem(true)]
    public class Threads : UserControl
    {
        private readonly ListView threadsListView;
        private IScriptDebuggerBase debugger;

        public Threads()
        {
            threadsListView = new ListView
            {
                Dock = DockStyle.Fill,
                View = View.Details,
                FullRowSelect = true,
                HideSelection = false,
                MultiSelect = false,
            };
            threadsListView.Columns.Add("Id", 60);
            threadsListView.Columns.Add("Name", 200);
            threadsListView.Columns.Add("Location", 260);
            threadsListView.DoubleClick += (o, e) => ActivateSelectedThread();
            Controls.Add(threadsListView);
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IScriptDebuggerBase Debugger
        {
            get { return debugger; }
            // The DebuggingStopped handler moves with the debugger, so an old debugger no longer
            // clears this list once a new one is set.
            set
            {
                if (debugger == value)
                    return;
                if (debugger != null)
                    debugger.DebuggingStopped -= Debugger_DebuggingStopped;
                debugger = value;
                if (debugger != null)
                    debugger.DebuggingStopped += Debugger_DebuggingStopped;
            }
        }

        public void SetThreads(ThreadInfo[] threads)
        {
            threadsListView.BeginUpdate();
            threadsListView.Items.Clear();
            // A null array is shown as an empty list. BeginUpdate and EndUpdate around the loop
            // keep the list from repainting for each item.
            foreach (var thread in threads ?? new ThreadInfo[0])
            {
                // ActivateSelectedThread reads back the ThreadInfo stored in Tag.
                var item = new ListViewItem(thread.ThreadId.ToString()) { Tag = thread };
                item.SubItems.Add(thread.Title);
                item.SubItems.Add(string.IsNullOrEmpty(thread.File) ? string.Empty
                    : string.Format("{0}, line {1}", Path.GetFileName(thread.File), thread.Line));
                // The active thread is marked with a bold font.
                if (thread.IsActive)
                    item.Font = new System.Drawing.Font(threadsListView.Font, System.Drawing.FontStyle.Bold);
                threadsListView.Items.Add(item);
            }
            threadsListView.EndUpdate();
        }

        private void ActivateSelectedThread()
        {
            // Nothing happens without a selection or without a debugger.
            if (threadsListView.SelectedItems.Count == 0 || debugger == null)
                return;
            var thread = (ThreadInfo)threadsListView.SelectedItems[0].Tag;
            debugger.ActivateThread(thread.ThreadId);
        }

        private void Debugger_DebuggingStopped(object sender, DebuggingStoppedEventArgs e)
        {
            threadsListView.Items.Clear();
        }
    }
}
