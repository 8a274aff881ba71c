/*
 * Hooks a text box's KeyDown, KeyPress and LostFocus events and drives two helpers: a popup list
 * of recommended names and a tooltip of parameter info. Each typed character is handled after the
 * text box has taken it. It can ask the completion service for names, which are filtered by the
 * word left of the caret and committed by replacing that word. The service comes from the
 * debugger's expression evaluator only while the debugger is at a break; otherwise typing shows
 * nothing, though Return still asks the site to evaluate. Dispose unhooks the events and releases
 * the popup and tooltip.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Veldevik.Common;
using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;

namespace Veldevik.Scripter.Debugger.UI.Evaluation.CodeCompletion
{
    /// <summary>
    /// Code completion in an expression text box: a list of names below the box while typing, and
    /// the parameters of the method being called. Return evaluates the expression when no list is
    /// shown.
    /// </summary>
    public abstract class EvaluationCodeCompletionControllerBase : IDisposable
    {
        /// <summary>
        /// The window that holds the text box.
        /// </summary>
        public interface ISite
        {
            /// <summary>
            /// The expression to complete; the key is the character just typed.
            /// </summary>
            string GetInitialExpression(string key);

            Task EvaluateCurrentExpressionAsync();
        }

        /// <summary>
        /// Holds the names from the last recommendation that start with the current word; the popup
        /// shows it.
        /// </summary>
        private readonly ListBox symbolsListBox;
        private readonly Popup symbolsPopup;
        private readonly ToolTip parameterInfoToolTip = new ToolTip();
        /// <summary>
        /// Set when the tooltip is shown and cleared when it is hidden; Escape is handled for the
        /// tooltip only while it is set.
        /// </summary>
        private bool parameterInfoShown;
        private bool disposed;

        protected EvaluationCodeCompletionControllerBase(ISite site, IScriptDebuggerBase debugger, TextBox textBox)
        {
            Site = site;
            Debugger = debugger;
            TextBox = textBox;

            symbolsListBox = new ListBox
            {
                IntegralHeight = false,
                BorderStyle = BorderStyle.FixedSingle,
                Size = new Size(DisplayScaling.AutoScale(240), DisplayScaling.AutoScale(160)),
            };
            // A double click in the list commits the selected name the same way Return or Tab
            // does.
            symbolsListBox.DoubleClick += (o, e) => Commit();
            symbolsPopup = new Popup(symbolsListBox) { FocusOnOpen = false, AutoClose = false };
            symbolsPopup.Size = symbolsListBox.Size;

            textBox.KeyDown += TextBox_KeyDown;
            textBox.KeyPress += TextBox_KeyPress;
            textBox.LostFocus += TextBox_LostFocus;
        }

        /// <summary>
        /// True while the list of names is shown.
        /// </summary>
        public bool IsActive => symbolsPopup.Visible;

        /// <summary>
        /// Images of the names, by kind; none when not set.
        /// </summary>
        public CodeCompletionPopupConfiguration PopupConfiguration { get; set; }

        protected ISite Site { get; private set; }

        protected IScriptDebuggerBase Debugger { get; private set; }

        protected TextBox TextBox { get; private set; }

        /// <summary>
        /// The completion service of the stopped script, or null when it has none.
        /// </summary>
        protected virtual ICodeCompletionService GetCodeCompletionService()
        {
            // Null when there is no debugger, it is not at a break, or it has no evaluator; each
            // completion step returns early on null.
            if (Debugger == null || Debugger.State != DebuggerState.Break || Debugger.ExpressionEvaluator == null)
                return null;
            return Debugger.ExpressionEvaluator.GetCodeCompletionService(null);
        }

        public void Dispose()
        {
            // Repeated calls do nothing, and the disposed flag also stops character handling that
            // was posted before disposal.
            if (disposed)
                return;
            disposed = true;
            TextBox.KeyDown -= TextBox_KeyDown;
            TextBox.KeyPress -= TextBox_KeyPress;
            TextBox.LostFocus -= TextBox_LostFocus;
            symbolsPopup.Close();
            symbolsPopup.Dispose();
            parameterInfoToolTip.Dispose();
        }

        private void TextBox_KeyDown(object sender, KeyEventArgs e)
        {
            // While the list is shown, Up, Down, Return, Tab and Escape act on the list and are
            // kept from the text box; any other key falls through to normal typing.
            if (IsActive)
            {
                switch (e.KeyCode)
                {
                    case Keys.Up:
                        MoveSelection(-1);
                        e.Handled = e.SuppressKeyPress = true;
                        return;
                    case Keys.Down:
                        MoveSelection(1);
                        e.Handled = e.SuppressKeyPress = true;
                        return;
                    case Keys.Return:
                    case Keys.Tab:
                        Commit();
                        e.Handled = e.SuppressKeyPress = true;
                        return;
                    case Keys.Escape:
                        CloseList();
                        e.Handled = e.SuppressKeyPress = true;
                        return;
                }
            }
            else if (e.KeyCode == Keys.Return)
            {
                // Without a list, Return closes the parameter info and hands evaluation to the
                // site instead of going into the box.
                HideParameterInfo();
                e.Handled = e.SuppressKeyPress = true;
                Site.EvaluateCurrentExpressionAsync();
            }
            else if (e.KeyCode == Keys.Escape && parameterInfoShown)
            {
                HideParameterInfo();
                e.Handled = true;
            }
            else if (e.KeyCode == Keys.Space && e.Control)
            {
                // Ctrl+Space asks for all names, keywords included, for an empty expression; the
                // position passed becomes 0 because it is capped at the expression length.
                ShowList(string.Empty, excludeKeywords: false);
                e.Handled = e.SuppressKeyPress = true;
            }
        }

        private void TextBox_KeyPress(object sender, KeyPressEventArgs e)
        {
            // The key is copied for the posted call; KeyPress is not marked handled, so the
            // character still enters the text.
            var key = e.KeyChar;
            // The list is shown once the character is in the text.
            TextBox.BeginInvoke(new Action(() => OnCharacterTyped(key)));
        }

        private void TextBox_LostFocus(object sender, EventArgs e)
        {
            // A click in the list can take focus from the box; the list then stays open so that
            // the click or double click can reach it.
            if (!symbolsListBox.Focused)
                CloseList();
            HideParameterInfo();
        }

        private void OnCharacterTyped(char key)
        {
            if (disposed)
                return;
            var service = GetCodeCompletionService();
            if (service == null)
                return;

            // Parameter info follows call punctuation: '(' or ',' shows it for the caret position,
            // and ')' hides it.
            if (key == '(' || key == ',')
                ShowParameterInfo(service);
            else if (key == ')')
                HideParameterInfo();

            var isWordCharacter = char.IsLetterOrDigit(key) || key == '_';
            // With the list open, word characters and backspace refine the filter; any other
            // character, such as '.' or a space, closes it.
            if (IsActive)
            {
                if (isWordCharacter || key == '\b')
                    FilterList();
                else
                    CloseList();
            }
            // A list closed just above can reopen on the same key. For example, '.' after a name
            // closes the old list and, if '.' is one of the service's completion keys, opens a new
            // one for the expression the site returns; the key also decides whether keywords are
            // left out.
            if (!IsActive && service.KeyConfiguration.CodeCompletionKeys.Contains(key) && (key == '.' || isWordCharacter))
                ShowList(Site.GetInitialExpression(key.ToString()), service.KeyConfiguration.ExcludeKeywordsCodeCompletionKeys.Contains(key));
        }

        private List<Symbol> symbols = new List<Symbol>();

        private void ShowList(string expression, bool excludeKeywords)
        {
            var service = GetCodeCompletionService();
            if (service == null)
                return;
            // A null expression falls back to the box text; the caret position is capped at the
            // expression length, so caret 10 on a 4-character expression gives 4.
            expression = expression ?? TextBox.Text;
            var position = Math.Min(TextBox.SelectionStart, expression.Length);
            symbols = service.SymbolRecommender.GetRecommendedSymbols(expression, position, excludeKeywords).ToList();
            // Nothing opens when the service recommends nothing or when no name starts with the
            // current word.
            if (symbols.Count == 0)
                return;
            FilterList();
            if (symbolsListBox.Items.Count == 0)
                return;

            // The popup is anchored at the character left of the caret and spans the box's height;
            // at caret 0 it uses character 0.
            var caret = TextBox.GetPositionFromCharIndex(Math.Max(0, TextBox.SelectionStart - 1));
            symbolsPopup.Show(TextBox, new Rectangle(caret.X, 0, 1, TextBox.Height));
        }

        private void FilterList()
        {
            var word = CurrentWord();
            var comparison = StringComparison.OrdinalIgnoreCase;
            symbolsListBox.BeginUpdate();
            symbolsListBox.Items.Clear();
            // Prefix match, ignoring case: with the word "co", Count and Color stay; an empty word
            // keeps every name.
            foreach (var symbol in symbols.Where(s => s.Name.StartsWith(word, comparison)))
                symbolsListBox.Items.Add(symbol.Name);
            symbolsListBox.EndUpdate();
            // An empty result closes the list; otherwise the first name is selected so that Return
            // or Tab always has something to commit.
            if (symbolsListBox.Items.Count == 0)
            {
                CloseList();
                return;
            }
            symbolsListBox.SelectedIndex = 0;
        }

        private void MoveSelection(int delta)
        {
            var index = symbolsListBox.SelectedIndex + delta;
            // Moves stop at the first and last names instead of wrapping.
            if (index >= 0 && index < symbolsListBox.Items.Count)
                symbolsListBox.SelectedIndex = index;
        }

        /// <summary>
        /// Replaces the word being typed with the selected name.
        /// </summary>
        private void Commit()
        {
            var name = symbolsListBox.SelectedItem as string;
            CloseList();
            // With nothing selected the list still closes and the text is left as it is.
            if (name == null)
                return;
            var end = TextBox.SelectionStart;
            // The word left of the caret is replaced: for text "x.Co" with the caret at 4 and the
            // name Count, start is 2, the text becomes "x.Count" and the caret goes to 7.
            var start = end - CurrentWord().Length;
            TextBox.Text = TextBox.Text.Substring(0, start) + name + TextBox.Text.Substring(end);
            TextBox.SelectionStart = start + name.Length;
            TextBox.SelectionLength = 0;
            // Focus goes back to the box, since a commit can come from a double click in the list.
            TextBox.Focus();
        }

        private void CloseList()
        {
            if (symbolsPopup.Visible)
                symbolsPopup.Close();
        }

        private string CurrentWord()
        {
            var text = TextBox.Text;
            var end = Math.Min(TextBox.SelectionStart, text.Length);
            var start = end;
            // Walks left from the caret over letters, digits and underscores: for "a.b_1" with the
            // caret at the end the word is "b_1", and a caret right after '.' gives an empty word.
            while (start > 0 && (char.IsLetterOrDigit(text[start - 1]) || text[start - 1] == '_'))
                start--;
            return text.Substring(start, end - start);
        }

        private void ShowParameterInfo(ICodeCompletionService service)
        {
            var info = service.ParameterInfoProvider.GetParameterInfo(TextBox.Text, TextBox.SelectionStart);
            // When there is no info or no candidate method, any tooltip already shown is hidden.
            if (info == null || info.Symbols.Count == 0)
            {
                HideParameterInfo();
                return;
            }
            // The candidate the provider deduces as current is the one that gets formatted.
            var text = service.ParameterInfoProvider.GetFormattedParameterInfoSymbolString(info, info.DeducedCurrentSymbolIndex);
            var caret = TextBox.GetPositionFromCharIndex(Math.Max(0, TextBox.SelectionStart - 1));
            // Placed below the box at the character left of the caret, like the list.
            parameterInfoToolTip.Show(text, TextBox, caret.X, TextBox.Height);
            parameterInfoShown = true;
        }

        private void HideParameterInfo()
        {
            if (!parameterInfoShown)
                return;
            parameterInfoToolTip.Hide(TextBox);
            parameterInfoShown = false;
        }
    }

    /// <summary>
    /// The default completion controller of the evaluate dialog.
    /// </summary>
    public class EvaluationCodeCompletionController : EvaluationCodeCompletionControllerBase
    {
        /// <summary>
        /// Adds nothing to the base, so completion uses the service the base gets from the
        /// debugger.
        /// </summary>
        public EvaluationCodeCompletionController(ISite site, IScriptDebuggerBase debugger, TextBox expressionTextBox)
            : base(site, debugger, expressionTextBox)
        {
        }
    }
}
