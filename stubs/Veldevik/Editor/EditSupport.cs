// Stand-in for the helper types of Veldevik.Editor (Veldevik library): line styles, the gutter and
// its hit test, the selection, navigation, and the search and go-to-line dialogs of the editor.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Veldevik.Editor
{
    /// <summary>How styled lines look: the marker colour fills the line, the text takes the
    /// text colour.</summary>
    public class EditLineStyle
    {
        public EditLineStyle(ISyntaxEdit owner)
        {
            Owner = owner;
        }

        public ISyntaxEdit Owner { get; private set; }

        /// <summary>The text colour of a styled line.</summary>
        public Color BackColor { get; set; } = Color.Black;

        /// <summary>The marker colour a styled line is filled with.</summary>
        public Color ForeColor { get; set; } = Color.Yellow;

        /// <summary>The colour of the marker's outline.</summary>
        public Color PenColor { get; set; } = Color.Empty;

        /// <summary>The gutter image of the style (an index into the editor's images).</summary>
        public int ImageIndex { get; set; } = -1;
    }

    [Flags]
    public enum HitTestCode
    {
        Unknown = 0,
        Text = 1,
        Gutter = 2,
        LineNumbers = 4,
        PanelControl = 8,
        PictureControl = 16,
        OutlineArea = 32,
    }

    public interface IHitTestInfo
    {
        HitTestCode HitTest { get; set; }

        /// <summary>The text position hit (column X, line Y), or (-1, -1).</summary>
        Point Position { get; set; }
    }

    public class HitTestInfo : IHitTestInfo
    {
        public HitTestCode HitTest { get; set; }

        public Point Position { get; set; } = new Point(-1, -1);
    }

    /// <summary>The left margin of the editor (the text is indented past it), where clicks set
    /// breakpoints.</summary>
    public class Gutter
    {
        private readonly SyntaxEdit owner;

        internal Gutter(SyntaxEdit owner)
        {
            this.owner = owner;
        }

        /// <summary>Width in pixels of the margin left of the text.</summary>
        public int Width { get; set; } = 18;

        public bool Visible { get; set; } = true;

        /// <summary>A point left of where the line's text starts (at most Width pixels) is in the
        /// gutter.</summary>
        public void GetHitTest(int x, int y, IHitTestInfo info)
        {
            var index = owner.GetCharIndexFromPosition(new Point(Math.Max(x, Width), y));
            var line = owner.GetLineFromCharIndex(index);
            var lineStart = owner.GetFirstCharIndexFromLine(line);
            info.Position = new Point(index - lineStart, line);
            var textLeft = lineStart >= 0 ? owner.GetPositionFromCharIndex(lineStart).X : Width;
            info.HitTest = Visible && x < Math.Min(Width, textLeft) ? HitTestCode.Gutter | HitTestCode.LineNumbers : HitTestCode.Text;
        }
    }

    public enum SelectionState
    {
        None,
        Stream,
        Block,
        Hidden,
    }

    public enum SelectionType
    {
        Stream,
        Block,
    }

    /// <summary>The editor's selection.</summary>
    public class Selection
    {
        private readonly SyntaxEdit owner;
        private SelectionState hiddenState = SelectionState.None;

        internal Selection(SyntaxEdit owner)
        {
            this.owner = owner;
        }

        public SelectionState SelectionState
        {
            get
            {
                if (hiddenState == SelectionState.Hidden)
                    return SelectionState.Hidden;
                return owner.SelectionLength > 0 ? SelectionState.Stream : SelectionState.None;
            }
            set
            {
                hiddenState = value == SelectionState.Hidden ? SelectionState.Hidden : SelectionState.None;
                owner.HideSelection = value == SelectionState.Hidden;
            }
        }

        public bool IsEmpty => owner.SelectionLength == 0;

        public string SelectedText => owner.SelectedText;

        public void Clear()
        {
            owner.SelectionLength = 0;
        }

        public void SelectLine()
        {
            var line = owner.GetLineFromCharIndex(owner.SelectionStart);
            var start = owner.GetFirstCharIndexFromLine(line);
            owner.Select(start, line < owner.Lines.Count ? owner.Lines[line].Length : 0);
        }

        public void SelectAll()
        {
            owner.SelectAll();
        }

        public void SetSelection(SelectionType selectionType, Point start, Point end)
        {
            var startIndex = owner.PositionToIndex(start);
            var endIndex = owner.PositionToIndex(end);
            owner.Select(Math.Min(startIndex, endIndex), Math.Abs(endIndex - startIndex));
        }

        /// <summary>Spells every line of the document as its language does.</summary>
        public void SmartFormatDocument()
        {
            owner.Source.FormatText();
        }
    }

    public interface INavigate
    {
        /// <summary>Moves the caret to a position (column X, line Y) and shows it.</summary>
        void MoveTo(Point position);

        void MoveTo(int x, int y);
    }

    /// <summary>Finds text in the editor.</summary>
    public class SearchDialog : Form
    {
        private readonly SyntaxEdit owner;
        private readonly TextBox findTextBox = new TextBox();
        private readonly CheckBox matchCaseCheckBox = new CheckBox { Text = "Match case", AutoSize = true };

        internal SearchDialog(SyntaxEdit owner)
        {
            this.owner = owner;
            Text = "Find";
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            ClientSize = new Size(330, 70);
            findTextBox.SetBounds(8, 8, 230, 20);
            matchCaseCheckBox.Location = new Point(8, 40);
            var findButton = new Button { Text = "Find Next", Bounds = new Rectangle(246, 6, 76, 24) };
            findButton.Click += (o, e) => FindNext();
            AcceptButton = findButton;
            Controls.AddRange(new Control[] { findTextBox, matchCaseCheckBox, findButton });
        }

        public string FindText
        {
            get { return findTextBox.Text; }
            set { findTextBox.Text = value; }
        }

        public bool FindNext()
        {
            if (string.IsNullOrEmpty(FindText))
                return false;
            var comparison = matchCaseCheckBox.Checked ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            var text = owner.Text;
            var start = owner.SelectionStart + owner.SelectionLength;
            var index = text.IndexOf(FindText, Math.Min(start, text.Length), comparison);
            if (index < 0)
                index = text.IndexOf(FindText, 0, comparison);
            if (index < 0)
                return false;
            owner.Select(index, FindText.Length);
            owner.ScrollToCaret();
            return true;
        }
    }

    /// <summary>Moves the caret to a line.</summary>
    public class GotoLineDialog : Form
    {
        private readonly SyntaxEdit owner;
        private readonly NumericUpDown lineUpDown = new NumericUpDown { Minimum = 1 };

        internal GotoLineDialog(SyntaxEdit owner)
        {
            this.owner = owner;
            Text = "Go To Line";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ShowInTaskbar = false;
            MinimizeBox = MaximizeBox = false;
            ClientSize = new Size(240, 70);
            lineUpDown.SetBounds(8, 8, 224, 20);
            var okButton = new Button { Text = "OK", DialogResult = DialogResult.OK, Bounds = new Rectangle(76, 38, 75, 24) };
            var cancelButton = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(157, 38, 75, 24) };
            AcceptButton = okButton;
            CancelButton = cancelButton;
            Controls.AddRange(new Control[] { lineUpDown, okButton, cancelButton });
        }

        public int Execute()
        {
            lineUpDown.Maximum = Math.Max(1, owner.Lines.Count);
            lineUpDown.Value = Math.Min(lineUpDown.Maximum, owner.Position.Y + 1);
            if (ShowDialog(owner.FindForm()) != DialogResult.OK)
                return -1;
            var line = (int)lineUpDown.Value - 1;
            owner.MoveTo(new Point(0, line));
            return line;
        }
    }

    /// <summary>Something that can be saved to and read from a file.</summary>
    public interface IExport
    {
        bool SaveFile(string fileName);

        bool LoadFile(string fileName);
    }
}
