/*
 * Shows two streams of text in a read-only text box: messages logged by the attached debugger, and
 * anything written to the process console, which the constructor redirects through a nested
 * TextWriter that raises events. Both handlers store each message in that stream's list under a
 * shared lock. They then post an append to the UI thread, which shows the text only if that
 * stream's filter is on. Clicking a status label flips its filter and rebuilds the whole box from
 * the stored lists. A static field records the newest instance's writer, so disposing an older
 * control does not undo a newer redirection.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.IO;
using System.Text;
using Veldevik.Scripter.Debugger;
using Veldevik.Common;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// Represents a user control for output.
    /// </summary>
    [ToolboxBitmap(typeof(Output), "Images.Output.Icon.bmp")]
    public partial class Output : UserControl
    {
        /// <summary>
        /// Shared by all instances: the writer of the Output that most recently called
        /// Console.SetOut.
        /// </summary>
        private static ConsoleWriter currentConsoleOut;
        private IScriptDebuggerBase debugger;
        private ConsoleWriter consoleOut;

        /// <summary>
        /// Initializes a new instance of the <see cref="Output"/> class.
        /// </summary>
        public Output()
        {
            InitializeComponent();

            // Initialize ConsoleWriter to redirect the output.
            consoleOut = new ConsoleWriter();
            // Write and WriteLine calls both go to the same handler.
            consoleOut.WriteEvent += Debugger_ConsoleMessageReceived;
            consoleOut.WriteLineEvent += Debugger_ConsoleMessageReceived;
            // Console.SetOut is process-wide, so constructing another Output moves console text to
            // the newest control.
            Console.SetOut(consoleOut);
            currentConsoleOut = consoleOut;

            // On dispose, detach from the writer and give the console back its standard output,
            // unless a newer Output has taken the console since.
            this.Disposed += (s, e) =>
            {
                consoleOut.WriteEvent -= Debugger_ConsoleMessageReceived;
                consoleOut.WriteLineEvent -= Debugger_ConsoleMessageReceived;
                if (currentConsoleOut == consoleOut)
                    Console.SetOut(new StreamWriter(Console.OpenStandardOutput()) { AutoFlush = true });
            };
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="Output"/> class.
        /// </summary>
        ~Output()
        {
            // Set the output to default output console.
            Console.SetOut(new StreamWriter(Console.OpenStandardOutput()) { AutoFlush = true });
        }

        /// <summary>
        /// Gets or sets the IScriptDebuggerBase instance.
        /// </summary>
        /// <value>The IScriptDebuggerBase instance.</value>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IScriptDebuggerBase Debugger
        {
            get
            {
                return debugger;
            }

            set
            {
                // Assigning the same debugger again does nothing, so this setter does not
                // subscribe the handler twice to it.
                if (debugger != value)
                {
                    if (debugger != null)
                    {
                        // Unsubscribe from the Debugger Log message received event.
                        debugger.LogMessageReceived -= Debugger_LogMessageReceived;
                    }

                    debugger = value;

                    if (debugger != null)
                    {
                        // Subscribe to the Debugger Log message received event.
                        debugger.LogMessageReceived += Debugger_LogMessageReceived;
                    }
                }
            }
        }

        /// <summary>
        /// Gets the selected message.
        /// </summary>
        /// <value>The selected message.</value>
        public string SelectedMessage
        {
            get
            {
                // Returns whatever text is selected in the box, which may span several messages or
                // part of one.
                return lbOutput.SelectedText;
            }
        }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        public void Clear()
        {
            // The stored lists are emptied too, so turning a filter back on does not bring cleared
            // messages back.
            debugMessages.Clear();
            generalMessages.Clear();
            lbOutput.Clear();
        }

        /// <summary>
        /// Localizes items on this control.
        /// </summary>
        public void Localize()
        {
            LoadFromResource();
        }

        #region Private Methods

        private void RunUiActionAndDoEvents(Action action)
        {
            // The pool task calls Invoke, which runs the action on the UI thread and blocks that
            // pool thread until the action finishes, while the event raiser returns without
            // waiting. DoEvents then lets pending window messages, such as repaints, run.
            Task.Run(() => this.Invoke(new Action(() =>
            {
                action();
                Application.DoEvents();
            })));
        }

        private void Debugger_LogMessageReceived(object sender, LogMessageReceivedEventArgs e)
        {
            // Pairs with the lock in PopulateListbox, which reads both lists on the UI thread
            // while events may add to them from other threads.
            lock (this.messageListsLock)
            {
                this.generalMessages.Add(e.Message);
            }

            this.RunUiActionAndDoEvents(() =>
            {
                // The filter is read when the posted action runs, not when the message arrives.
                // The message is stored either way, so it shows up after a later toggle.
                if (showGeneral)
                {
                    // Appended as given with no line break added, unlike console text.
                    lbOutput.AppendText(e.Message);
                    lbOutput.SelectionStart = lbOutput.Text.Length;
                    lbOutput.SelectionLength = 0;
                }
            });
        }

        private void Debugger_ConsoleMessageReceived(object sender, ConsoleWriterEventArgs e)
        {
            lock (this.messageListsLock)
            {
                this.debugMessages.Add(e.Value);
            }

            this.RunUiActionAndDoEvents(() =>
            {
                if (showDebug)
                {
                    // Each console write becomes its own line, so Console.Write("a") followed by
                    // Console.Write("b") shows "a" and "b" on two lines.
                    lbOutput.AppendText(e.Value + "\r\n");
                    lbOutput.SelectionStart = lbOutput.Text.Length;
                    lbOutput.SelectionLength = 0;
                }
            });
        }

        private void ssDebug_Click(object sender, EventArgs e)
        {
            showDebug = !showDebug;
            sslDebug.BackColor = showDebug ? SystemColors.Info : SystemColors.Control;
            PopulateListbox();
        }

        private void sslGeneral_Click(object sender, EventArgs e)
        {
            showGeneral = !showGeneral;
            sslGeneral.BackColor = showGeneral ? SystemColors.Info : SystemColors.Control;
            PopulateListbox();
        }

        private void PopulateListbox(int index = -1)
        {
            // Puts all console messages first and all log messages after, so arrival order between
            // the streams is lost. For example, console "d1", log "g1", console "d2" shows as d1,
            // d2, g1. Log messages also get a line break here that live appends did not add.
            var sb = new StringBuilder();

            lock (this.messageListsLock)
            {
                if (showDebug)
                {
                    foreach (var message in this.debugMessages)
                    {
                        sb.AppendLine(message);
                    }
                }

                if (showGeneral)
                {
                    foreach (var message in this.generalMessages)
                    {
                        sb.AppendLine(message);
                    }
                }
            }

            lbOutput.Text = sb.ToString();
            lbOutput.SelectionLength = 0;
            // With the default index of -1 the caret goes to the start; otherwise it goes to the
            // first character of that line.
            lbOutput.SelectionStart = index >= 0 ? lbOutput.GetFirstCharIndexFromLine(index) : 0;
        }

        private void cmiCopy_Click(object sender, EventArgs e)
        {
            string s = this.SelectedMessage;
            // Clipboard.SetText rejects an empty string, so nothing is copied without a selection.
            if (!string.IsNullOrEmpty(s))
            {
                Clipboard.SetText(s);
            }
        }

        private void cmiClearAll_Click(object sender, EventArgs e)
        {
            this.Clear();
        }

        private void cmOutput_Opening(object sender, CancelEventArgs e)
        {
            bool b = !string.IsNullOrEmpty(this.SelectedMessage);
            this.cmiCopy.Enabled = b;

            // Follows the box's visible text, so with both filters off Clear All stays disabled
            // even while the stored lists hold messages.
            bool hasItems = lbOutput.Text.Length > 0;
            this.cmiClearAll.Enabled = hasItems;
        }

        private void Output_Load(object sender, EventArgs e)
        {
            LoadFromResource();
        }

        /// <summary>
        /// Called on Load and by Localize, replacing the designer captions with the StringConsts
        /// values each time.
        /// </summary>
        private void LoadFromResource()
        {
            cmiCopy.Text = StringConsts.CopyCaption;
            cmiClearAll.Text = StringConsts.ClearAllCaption;
            sslDebug.Text = StringConsts.DebugCaption;
            sslGeneral.Text = StringConsts.GeneralCaption;
        }
        #endregion

        /// <summary>
        /// Carries the string passed to a single Write or WriteLine call.
        /// </summary>
        internal class ConsoleWriterEventArgs : EventArgs
        {
            public ConsoleWriterEventArgs(string value)
            {
                Value = value;
            }

            // Gets or sets the console output string.
            public string Value { get; private set; }
        }

        // This class redirect the console output to this application.
        internal class ConsoleWriter : TextWriter
        {
            public event EventHandler<ConsoleWriterEventArgs> WriteEvent;
            public event EventHandler<ConsoleWriterEventArgs> WriteLineEvent;

            public override Encoding Encoding
            {
                get
                {
                    return Encoding.UTF8;
                }
            }

            // Overrides the Write method to invoke WriteEvent event.
            public override void Write(string value)
            {
                // Handlers run synchronously on the thread that wrote to the console, before the
                // base call.
                if (WriteEvent != null)
                {
                    WriteEvent.Invoke(this, new ConsoleWriterEventArgs(value));
                }

                base.Write(value);
            }

            // Overrides the WriteLine method to invoke WriteLineEvent event.
            public override void WriteLine(string value)
            {
                if (WriteLineEvent != null)
                {
                    WriteLineEvent.Invoke(this, new ConsoleWriterEventArgs(value));
                }

                base.WriteLine(value);
            }
        }
    }
}
