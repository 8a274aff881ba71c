// Stand-in for Veldevik.Editor.SyntaxEdit (Veldevik library): the code editor control, here a
// WinForms RichTextBox bound to a TextSource, with a gutter for breakpoints, line styles for the
// debugger's markers, and code completion asked of its parser.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Veldevik.Common;
using Veldevik.Syntax;
using Veldevik.Syntax.CodeCompletion;
using TextSourceType = Veldevik.Editor.TextSource.TextSource;

namespace Veldevik.Editor
{
    /// <summary>What callers use of a code editor.</summary>
    public interface ISyntaxEdit : IControl
    {
        event CodeCompletionEvent NeedCodeCompletion;

        event EventHandler ModifiedChanged;

        event NotifyEvent SourceStateChanged;

        TextSourceType Source { get; set; }

        ILexer Lexer { get; set; }

        IStringList Lines { get; }

        Point Position { get; set; }

        bool ReadOnly { get; set; }

        bool Modified { get; set; }

        Selection Selection { get; }

        Gutter Gutter { get; }

        IList<EditLineStyle> LineStyles { get; }

        SearchDialog SearchDialog { get; }

        GotoLineDialog GotoLineDialog { get; }

        void MakeVisible(Point position);

        void MakeVisible(Point position, bool centerLine);

        /// <summary>Types text at the caret; with select, the text is left selected.</summary>
        void Insert(string text, bool select);

        void MoveCharLeft();

        new bool Focus();

        /// <summary>Whether the editor shows its own context menu (cut, copy, paste, ...).</summary>
        bool UseDefaultMenu { get; set; }

        bool LoadFile(string fileName);

        bool SaveFile(string fileName);
    }

    [ToolboxItem(true)]
    public class SyntaxEdit : RichTextBox, ISyntaxEdit, INavigate
    {
        private TextSourceType source;
        private TextSourceType ownSource;
        private ILexer lexer;
        private bool updatingText;
        private readonly Timer reparseTimer = new Timer { Interval = 500 };
        private readonly Timer completionTimer = new Timer { Interval = 700 };
        private readonly ToolTip quickInfoToolTip = new ToolTip();
        private readonly ListBox completionListBox = new ListBox { IntegralHeight = false, Width = 260, Height = 160 };
        private readonly ToolStripDropDown completionDropDown = new ToolStripDropDown { AutoClose = true, Padding = Padding.Empty };
        private SearchDialog searchDialog;
        private GotoLineDialog gotoLineDialog;
        private Point hoverPosition = new Point(-1, -1);
        private int completionWordStart = -1;

        public SyntaxEdit()
        {
            AcceptsTab = true;
            WordWrap = false;
            DetectUrls = false;
            ScrollBars = RichTextBoxScrollBars.Both;
            Font = new Font(FontFamily.GenericMonospace, 9f);
            ShowSelectionMargin = true;
            Selection = new Selection(this);
            Gutter = new Gutter(this);
            LineStyles = new List<EditLineStyle>();
            DefaultMenu = new ContextMenuStrip();
            ContextMenuStrip = DefaultMenu;
            InitDefaultMenu();
            DefaultMenu.Opening += (o, e) => UpdateMenu();

            completionDropDown.Items.Add(new ToolStripControlHost(completionListBox) { AutoSize = false, Size = completionListBox.Size, Padding = Padding.Empty, Margin = Padding.Empty });
            completionListBox.DoubleClick += (o, e) => CommitCompletion();
            completionListBox.KeyDown += CompletionListBox_KeyDown;

            reparseTimer.Tick += (o, e) =>
            {
                reparseTimer.Stop();
                (Lexer as ISyntaxParser)?.ReparseText();
            };
            completionTimer.Tick += (o, e) =>
            {
                completionTimer.Stop();
                if (hoverPosition.Y < 0)
                    return;
                var args = new CodeCompletionArgs { ToolTip = true };
                args.Init(CodeCompletionType.QuickInfo, hoverPosition);
                OnNeedCompletion(args);
            };

            Source = null;
        }

        public SyntaxEdit(IContainer container)
            : this()
        {
            container?.Add(this);
        }

        public event CodeCompletionEvent NeedCodeCompletion;

        public event NotifyEvent SourceStateChanged;

        /// <summary>The text shown; the editor's own when none is given.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public TextSourceType Source
        {
            get { return source; }
            set
            {
                if (source != null)
                {
                    source.TextChanged -= Source_TextChanged;
                    source.LineStylesChanged -= Source_LineStylesChanged;
                    source.StateChanged -= Source_StateChanged;
                }
                if (value == null)
                {
                    if (ownSource == null)
                        ownSource = new TextSourceType();
                    value = ownSource;
                }
                source = value;
                source.TextChanged += Source_TextChanged;
                source.LineStylesChanged += Source_LineStylesChanged;
                source.StateChanged += Source_StateChanged;
                if (lexer != null)
                    source.Lexer = lexer;
                else
                    lexer = source.Lexer;
                base.ReadOnly = source.ReadOnly;
                ShowSourceText();
            }
        }

        /// <summary>The lexer or parser of the text; a parser is given the editor's lines.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual ILexer Lexer
        {
            get { return lexer; }
            set
            {
                lexer = value;
                source.Lexer = value;
                (value as ISyntaxParser)?.ReparseText();
            }
        }

        [Browsable(false)]
        public new IStringList Lines => source.Lines;

        public override string Text
        {
            get { return base.Text; }
            set { source.Text = value; }
        }

        public new bool ReadOnly
        {
            get { return base.ReadOnly; }
            set
            {
                base.ReadOnly = value;
                source.ReadOnly = value;
            }
        }

        /// <summary>The caret: column (X) and line (Y), 0-based.</summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Point Position
        {
            get
            {
                var line = GetLineFromCharIndex(SelectionStart);
                return new Point(SelectionStart - GetFirstCharIndexFromLine(line), line);
            }
            set
            {
                SelectionStart = PositionToIndex(value);
                SelectionLength = 0;
            }
        }

        [Browsable(false)]
        public Selection Selection { get; private set; }

        [Browsable(false)]
        public Gutter Gutter { get; private set; }

        /// <summary>The styles lines can be given through Source.LineStyles, by index.</summary>
        [Browsable(false)]
        public IList<EditLineStyle> LineStyles { get; private set; }

        [Browsable(false)]
        public ContextMenuStrip DefaultMenu { get; private set; }

        /// <summary>Whether DefaultMenu is the editor's context menu; off, the editor has none
        /// unless the host gives it one.</summary>
        [DefaultValue(true)]
        public bool UseDefaultMenu
        {
            get { return ContextMenuStrip == DefaultMenu; }
            set
            {
                if (value)
                    ContextMenuStrip = DefaultMenu;
                else if (ContextMenuStrip == DefaultMenu)
                    ContextMenuStrip = null;
            }
        }

        [Browsable(false)]
        public SearchDialog SearchDialog => searchDialog ?? (searchDialog = new SearchDialog(this));

        [Browsable(false)]
        public GotoLineDialog GotoLineDialog => gotoLineDialog ?? (gotoLineDialog = new GotoLineDialog(this));

        public new bool LoadFile(string fileName)
        {
            return source.LoadFile(fileName);
        }

        public new bool SaveFile(string fileName)
        {
            return source.SaveFile(fileName);
        }

        public void MakeVisible(Point position)
        {
            MakeVisible(position, false);
        }

        /// <summary>Scrolls the position into view.</summary>
        public virtual void MakeVisible(Point position, bool centerLine)
        {
            var caret = SelectionStart;
            var length = SelectionLength;
            SelectionStart = PositionToIndex(position);
            ScrollToCaret();
            Select(caret, length);
        }

        public void Insert(string text, bool select)
        {
            if (ReadOnly)
                return;
            var start = SelectionStart;
            SelectedText = text ?? string.Empty;
            if (select)
                Select(start, (text ?? string.Empty).Length);
        }

        public void MoveCharLeft()
        {
            if (SelectionStart > 0)
                Select(SelectionStart - 1, 0);
        }

        public void MoveTo(Point position)
        {
            Position = position;
            ScrollToCaret();
        }

        public void MoveTo(int x, int y)
        {
            MoveTo(new Point(x, y));
        }

        /// <summary>Puts the caret where the mouse is, while something is dragged over the editor.</summary>
        public void MoveCaretOnDrag()
        {
            var index = GetCharIndexFromPosition(PointToClient(Cursor.Position));
            Select(index, 0);
        }

        /// <summary>Asks for completion or quick info now, or after the request's interval.</summary>
        public void ExecuteCodeCompletion(CodeCompletionArgs e)
        {
            if (e.Interval > 0 && e.AllowAsync)
            {
                var timer = new Timer { Interval = e.Interval };
                timer.Tick += (o, a) =>
                {
                    timer.Stop();
                    timer.Dispose();
                    OnNeedCompletion(e);
                };
                timer.Start();
                return;
            }
            OnNeedCompletion(e);
        }

        /// <summary>Stops the pending quick info request of the pointer.</summary>
        public void DisableCodeCompletionTimer()
        {
            completionTimer.Stop();
        }

        /// <summary>
        /// Answers a completion or quick info request: handlers of NeedCodeCompletion first, then
        /// the parser; a list or quick info then shows when the request notifies. True when
        /// something was shown or handled.
        /// </summary>
        protected virtual bool OnNeedCompletion(CodeCompletionArgs e)
        {
            if (e.Provider == null)
            {
                NeedCodeCompletion?.Invoke(this, e);
                if (!e.Handled && e.Provider == null)
                    (Lexer as ISyntaxParser)?.ProcessCodeCompletion(e.StartPosition, e);
            }
            if (!e.NeedShow || !e.Notify || e.Provider == null)
                return e.Handled;

            var members = e.Provider as IListMembers;
            var quickInfo = e.Provider as IQuickInfo;
            if (members != null && (e.CompletionType == CodeCompletionType.ListMembers || e.CompletionType == CodeCompletionType.CompleteWord))
                ShowCompletionList(members);
            else if (members != null)
                ShowToolTip(string.Join(Environment.NewLine, members.Select(m => m.Name)), e.StartPosition);
            else if (quickInfo != null && !string.IsNullOrEmpty(quickInfo.Text))
                ShowToolTip(quickInfo.Text, e.StartPosition);
            return true;
        }

        /// <summary>Fills the context menu: cut, copy, paste, select all, find.</summary>
        protected virtual void InitDefaultMenu()
        {
            DefaultMenu.Items.Add(new ToolStripMenuItem("Cu&t", null, (o, e) => Cut()) { ShortcutKeys = Keys.Control | Keys.X });
            DefaultMenu.Items.Add(new ToolStripMenuItem("&Copy", null, (o, e) => Copy()) { ShortcutKeys = Keys.Control | Keys.C });
            DefaultMenu.Items.Add(new ToolStripMenuItem("&Paste", null, (o, e) => Paste()) { ShortcutKeys = Keys.Control | Keys.V });
            DefaultMenu.Items.Add(new ToolStripSeparator());
            DefaultMenu.Items.Add(new ToolStripMenuItem("Select &All", null, (o, e) => SelectAll()) { ShortcutKeys = Keys.Control | Keys.A });
            DefaultMenu.Items.Add(new ToolStripMenuItem("&Find...", null, (o, e) => SearchDialog.Show(FindForm())) { ShortcutKeys = Keys.Control | Keys.F });
        }

        /// <summary>Enables the context menu's items for the current state.</summary>
        protected virtual void UpdateMenu()
        {
            DefaultMenu.Items[0].Enabled = !ReadOnly && SelectionLength > 0;
            DefaultMenu.Items[1].Enabled = SelectionLength > 0;
            DefaultMenu.Items[2].Enabled = !ReadOnly;
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (updatingText)
                return;
            source.SetTextFromEditor(base.Text);
            if (Lexer is ISyntaxParser)
            {
                reparseTimer.Stop();
                reparseTimer.Start();
            }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || ReadOnly)
                return;
            if (e.KeyChar == '.')
                BeginInvoke(new Action(() => RequestCompletion(CodeCompletionType.ListMembers)));
            else if (e.KeyChar == '\r')
                BeginInvoke(new Action(AutoComplete));
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Space && e.Control)
            {
                RequestCompletion(CodeCompletionType.CompleteWord);
                e.Handled = e.SuppressKeyPress = true;
            }
            else if (e.KeyCode == Keys.G && e.Control)
            {
                GotoLineDialog.Execute();
                e.Handled = e.SuppressKeyPress = true;
            }
            else if (e.KeyCode == Keys.F3 && searchDialog != null)
            {
                searchDialog.FindNext();
                e.Handled = true;
            }
            base.OnKeyDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var index = GetCharIndexFromPosition(e.Location);
            var line = GetLineFromCharIndex(index);
            var position = new Point(index - GetFirstCharIndexFromLine(line), line);
            if (position != hoverPosition)
            {
                hoverPosition = position;
                quickInfoToolTip.Hide(this);
                completionTimer.Stop();
                completionTimer.Start();
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            hoverPosition = new Point(-1, -1);
            completionTimer.Stop();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                reparseTimer.Dispose();
                completionTimer.Dispose();
                quickInfoToolTip.Dispose();
                completionDropDown.Dispose();
                searchDialog?.Dispose();
                gotoLineDialog?.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>The character offset of a position (column X, line Y).</summary>
        internal int PositionToIndex(Point position)
        {
            var lines = source.Lines;
            if (lines.Count == 0)
                return 0;
            var line = Math.Max(0, Math.Min(position.Y, lines.Count - 1));
            var start = GetFirstCharIndexFromLine(line);
            if (start < 0)
                start = TextLength;
            return Math.Min(TextLength, start + Math.Max(0, Math.Min(position.X, lines[line].Length)));
        }

        private void RequestCompletion(CodeCompletionType completionType)
        {
            var args = new CodeCompletionArgs();
            args.Init(completionType, Position);
            OnNeedCompletion(args);
        }

        private void AutoComplete()
        {
            var parser = Lexer as ISyntaxParser;
            if (parser == null)
                return;
            var code = string.Empty;
            if (parser.ProcessAutoComplete(null, Position, ref code) && !string.IsNullOrEmpty(code))
            {
                var position = Position;
                var previous = position.Y > 0 ? Lines[position.Y - 1] : string.Empty;
                var indent = previous.Substring(0, previous.Length - previous.TrimStart().Length);
                var caret = SelectionStart;
                SelectedText = Environment.NewLine + indent + code;
                Select(caret, 0);
            }
        }

        private void ShowCompletionList(IListMembers members)
        {
            completionListBox.BeginUpdate();
            completionListBox.Items.Clear();
            foreach (var member in members)
                completionListBox.Items.Add(member.Name);
            completionListBox.EndUpdate();
            if (completionListBox.Items.Count == 0)
                return;
            completionListBox.SelectedIndex = 0;
            var position = Position;
            var line = position.Y < Lines.Count ? Lines[position.Y] : string.Empty;
            var start = Math.Min(position.X, line.Length);
            while (start > 0 && (char.IsLetterOrDigit(line[start - 1]) || line[start - 1] == '_'))
                start--;
            completionWordStart = SelectionStart - (position.X - start);
            var caret = GetPositionFromCharIndex(Math.Max(0, SelectionStart - 1));
            completionDropDown.Show(this, new Point(caret.X, caret.Y + Font.Height + 2));
            completionListBox.Focus();
        }

        private void CompletionListBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return || e.KeyCode == Keys.Tab)
            {
                CommitCompletion();
                e.Handled = true;
            }
            else if (e.KeyCode == Keys.Escape)
            {
                completionDropDown.Close();
                Focus();
                e.Handled = true;
            }
        }

        private void CommitCompletion()
        {
            var name = completionListBox.SelectedItem as string;
            completionDropDown.Close();
            Focus();
            if (name == null || completionWordStart < 0)
                return;
            Select(completionWordStart, Math.Max(0, SelectionStart - completionWordStart));
            SelectedText = name;
        }

        private void ShowToolTip(string text, Point position)
        {
            var location = GetPositionFromCharIndex(PositionToIndex(position));
            quickInfoToolTip.Show(text, this, location.X, location.Y + Font.Height + 2, 5000);
        }

        private void ShowSourceText()
        {
            updatingText = true;
            try
            {
                base.Text = source.Text;
            }
            finally
            {
                updatingText = false;
            }
            ApplyLineStyles();
        }

        private void Source_TextChanged(object sender, EventArgs e)
        {
            ShowSourceText();
            (Lexer as ISyntaxParser)?.ReparseText();
        }

        private void Source_LineStylesChanged(object sender, EventArgs e)
        {
            ApplyLineStyles();
        }

        private void Source_StateChanged(object sender, NotifyEventArgs e)
        {
            if (e.State == NotifyState.ReadOnlyChanged && base.ReadOnly != source.ReadOnly)
                base.ReadOnly = source.ReadOnly;
            SourceStateChanged?.Invoke(this, e);
        }

        /// <summary>Colours the styled ranges of the source: the style's marker colour behind the
        /// text and, darkened, in bold for the text itself (so the marker shows where the text box
        /// paints no background colours), and indents the text past the gutter.</summary>
        private void ApplyLineStyles()
        {
            if (!IsHandleCreated && TextLength == 0)
                return;
            var caret = SelectionStart;
            var length = SelectionLength;
            updatingText = true;
            try
            {
                SelectAll();
                SelectionBackColor = BackColor;
                SelectionColor = ForeColor;
                SelectionFont = Font;
                SelectionIndent = Gutter.Visible ? Gutter.Width : 0;
                foreach (var styled in source.LineStyles.Items)
                {
                    if (styled.Item2 < 0 || styled.Item2 >= LineStyles.Count)
                        continue;
                    var style = LineStyles[styled.Item2];
                    var start = PositionToIndex(styled.Item1.StartPoint);
                    var end = PositionToIndex(styled.Item1.EndPoint);
                    if (end <= start)
                        end = PositionToIndex(new Point(int.MaxValue, styled.Item1.StartPoint.Y));
                    Select(start, Math.Max(0, end - start));
                    SelectionBackColor = style.ForeColor;
                    SelectionColor = ControlPaint.Dark(style.ForeColor, 0.5f);
                    SelectionFont = new Font(Font, FontStyle.Bold);
                }
            }
            finally
            {
                Select(caret, length);
                updatingText = false;
            }
        }
    }
}
