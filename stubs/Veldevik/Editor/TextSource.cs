// Stand-in for Veldevik.Editor.TextSource (Veldevik library): the text an editor shows, as lines,
// with its file, line styles (debugger markers) and the lexer that reads it.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using Veldevik.Common;
using Veldevik.Syntax;

namespace Veldevik.Editor.TextSource
{
    /// <summary>The lines of a text source.</summary>
    public class TextStrings : StringList
    {
    }

    public interface ITextParsing
    {
        /// <summary>Spells the whole text as its language does (keywords capitalized).</summary>
        void FormatText();
    }

    /// <summary>The style numbers (indexes into the editor's LineStyles) given to lines.</summary>
    public class LineStylesList
    {
        private readonly TextSource owner;
        private readonly List<Tuple<Range, int>> styles = new List<Tuple<Range, int>>();

        internal LineStylesList(TextSource owner)
        {
            this.owner = owner;
        }

        public int Count => styles.Count;

        /// <summary>Gives a whole line a style.</summary>
        public void SetLineStyle(int line, int style)
        {
            SetLineStyle(new Range(0, line, int.MaxValue, line), style);
        }

        /// <summary>Gives a line a style; with a count of lines, the lines that follow too.</summary>
        public void SetLineStyle(int line, int style, int count)
        {
            SetLineStyle(new Range(0, line, int.MaxValue, line + Math.Max(1, count) - 1), style);
        }

        public void SetLineStyle(Range range, int style)
        {
            styles.RemoveAll(s => s.Item2 == style && s.Item1.StartPoint.Y == range.StartPoint.Y);
            styles.Add(Tuple.Create(range, style));
            owner.OnLineStylesChanged();
        }

        /// <summary>Takes a style off a line; true when it had it.</summary>
        public bool RemoveLineStyle(int line, int style)
        {
            var removed = styles.RemoveAll(s => s.Item2 == style && s.Item1.StartPoint.Y <= line && line <= s.Item1.EndPoint.Y) > 0;
            if (removed)
                owner.OnLineStylesChanged();
            return removed;
        }

        public void Clear()
        {
            styles.Clear();
            owner.OnLineStylesChanged();
        }

        /// <summary>The styled ranges, in the order they were set.</summary>
        public IEnumerable<Tuple<Range, int>> Items => styles.ToArray();
    }

    [ToolboxItem(true)]
    public class TextSource : Component, Veldevik.Editor.IExport, ITextParsing
    {
        private readonly TextStrings lines = new TextStrings();
        private string fileName;
        private bool readOnly;
        private bool modified;
        private ILexer lexer;

        public TextSource()
        {
            lines.Add(string.Empty);
            LineStyles = new LineStylesList(this);
        }

        public TextSource(IContainer container)
            : this()
        {
            container?.Add(this);
        }

        /// <summary>Raised when the text was changed, loaded or saved, or its file name or
        /// read-only state changed.</summary>
        public event NotifyEvent StateChanged;

        internal event EventHandler TextChanged;

        internal event EventHandler LineStylesChanged;

        public TextStrings Lines => lines;

        public string Text
        {
            get { return lines.Text; }
            set
            {
                lines.Text = value;
                Modified = false;
                OnTextChanged();
                OnStateChanged(NotifyState.Edit);
            }
        }

        [DefaultValue(null)]
        public string FileName
        {
            get { return fileName; }
            set
            {
                fileName = value;
                if (lexer != null)
                    lexer.FileName = value;
                OnStateChanged(NotifyState.FileNameChanged);
            }
        }

        [DefaultValue(false)]
        public bool ReadOnly
        {
            get { return readOnly; }
            set
            {
                if (readOnly == value)
                    return;
                readOnly = value;
                OnStateChanged(NotifyState.ReadOnlyChanged);
            }
        }

        /// <summary>Kept for the designer; the stand-in keeps lines as strings either way.</summary>
        [DefaultValue(true)]
        public bool OptimizedForMemory { get; set; } = true;

        [Browsable(false)]
        public bool Modified
        {
            get { return modified; }
            set
            {
                if (modified == value)
                    return;
                modified = value;
                OnStateChanged(NotifyState.Modified);
            }
        }

        [Browsable(false)]
        public LineStylesList LineStyles { get; private set; }

        /// <summary>The lexer or parser that reads this text.</summary>
        [Browsable(false)]
        public ILexer Lexer
        {
            get { return lexer; }
            set
            {
                lexer = value;
                if (lexer != null)
                {
                    lexer.Strings = lines;
                    if (fileName != null)
                        lexer.FileName = fileName;
                }
            }
        }

        public bool SaveFile(string fileName)
        {
            File.WriteAllText(fileName, Text, Encoding.UTF8);
            Modified = false;
            OnStateChanged(NotifyState.Saved);
            return true;
        }

        public bool LoadFile(string fileName)
        {
            Text = File.ReadAllText(fileName);
            FileName = fileName;
            OnStateChanged(NotifyState.Loaded);
            return true;
        }

        public void FormatText()
        {
            var parser = lexer as ISyntaxParser;
            if (parser == null)
                return;
            var changed = false;
            for (var i = 0; i < lines.Count; i++)
            {
                var formatted = parser.SmartFormatLine(lines[i]);
                if (formatted != lines[i])
                {
                    lines[i] = formatted;
                    changed = true;
                }
            }
            if (changed)
            {
                Modified = true;
                OnTextChanged();
            }
        }

        /// <summary>The offset in the text of a position (column X, line Y, 0-based).</summary>
        public int TextPointToAbsolutePosition(Point position)
        {
            var offset = 0;
            var newLine = Environment.NewLine.Length;
            for (var i = 0; i < Math.Min(position.Y, lines.Count); i++)
                offset += lines[i].Length + newLine;
            if (position.Y < lines.Count)
                offset += Math.Min(Math.Max(0, position.X), lines[position.Y].Length);
            return offset;
        }

        public Point AbsolutePositionToTextPoint(int position)
        {
            var newLine = Environment.NewLine.Length;
            for (var i = 0; i < lines.Count; i++)
            {
                if (position <= lines[i].Length)
                    return new Point(Math.Max(0, position), i);
                position -= lines[i].Length + newLine;
            }
            return new Point(lines.Count == 0 ? 0 : lines[lines.Count - 1].Length, Math.Max(0, lines.Count - 1));
        }

        /// <summary>Takes text typed in an editor, without telling the editors back.</summary>
        internal void SetTextFromEditor(string text)
        {
            lines.Text = text;
            Modified = true;
            OnStateChanged(NotifyState.Edit);
        }

        internal void OnLineStylesChanged()
        {
            LineStylesChanged?.Invoke(this, EventArgs.Empty);
        }

        private void OnTextChanged()
        {
            TextChanged?.Invoke(this, EventArgs.Empty);
        }

        private void OnStateChanged(NotifyState state)
        {
            StateChanged?.Invoke(this, new NotifyEventArgs(state));
        }
    }
}
