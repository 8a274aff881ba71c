// Stand-in for the text helpers of Veldevik.Common (Veldevik library): string lists, text undo
// operations, file export and change notification.
using System;
using System.Collections.Generic;

namespace Veldevik.Common
{
    /// <summary>Lines of text, also readable and writable as one string.</summary>
    public interface IStringList : IList<string>
    {
        string Text { get; set; }
    }

    public class StringList : List<string>, IStringList
    {
        public StringList()
        {
        }

        public StringList(IEnumerable<string> lines)
            : base(lines)
        {
        }

        /// <summary>The lines joined with line breaks; setting splits the text into lines.</summary>
        public string Text
        {
            get { return string.Join(Environment.NewLine, this); }
            set
            {
                Clear();
                AddRange(SplitLines(value));
            }
        }

        public static string[] SplitLines(string text)
        {
            return (text ?? string.Empty).Replace("\r\n", "\n").Replace('\r', '\n').Split('\n');
        }
    }

    /// <summary>Replaces Length characters at Position of a line by Text.</summary>
    public class TextUndo
    {
        public TextUndo(int position, int length, string text)
        {
            Position = position;
            Length = length;
            Text = text;
        }

        public int Position { get; private set; }

        public int Length { get; private set; }

        public string Text { get; private set; }
    }

    public interface ITextUndoList : IList<TextUndo>
    {
    }

    public class TextUndoList : List<TextUndo>, ITextUndoList
    {
        /// <summary>Applies the replacements to a line, the last one first.</summary>
        public string Apply(string line)
        {
            for (var i = Count - 1; i >= 0; i--)
            {
                var undo = this[i];
                if (undo.Position < 0 || undo.Position + undo.Length > line.Length)
                    continue;
                line = line.Substring(0, undo.Position) + undo.Text + line.Substring(undo.Position + undo.Length);
            }
            return line;
        }
    }


    public enum NotifyState
    {
        Edit,
        Modified,
        ReadOnlyChanged,
        FileNameChanged,
        Loaded,
        Saved,
    }

    public class NotifyEventArgs : EventArgs
    {
        public NotifyEventArgs(NotifyState state)
        {
            State = state;
        }

        public NotifyState State { get; private set; }
    }

    public delegate void NotifyEvent(object sender, NotifyEventArgs e);
}
