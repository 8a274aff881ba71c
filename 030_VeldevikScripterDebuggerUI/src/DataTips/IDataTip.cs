using System.Drawing;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;
using Veldevik.Scripter.Debugger.UI.DataTips.Painting;

namespace Veldevik.Scripter.Debugger.UI.DataTips
{
    /// <summary>
    /// A data tip shown by <see cref="DataTip.Show"/>: it evaluates first and shows itself when the
    /// results are in.
    /// </summary>
    public interface IDataTip
    {
        DataTipShowParameters Parameters { get; }

        DataTipState State { get; }

        /// <summary>
        /// True while a child tip of one of its items is shown.
        /// </summary>
        bool HasExpandedItem { get; }

        Rectangle ScreenBounds { get; }

        /// <summary>
        /// Closes the tip, or cancels its evaluation when it is not shown yet.
        /// </summary>
        void Close();
    }

    /// <summary>
    /// What the parts of a data tip (list, scroll buttons, painter) need of it.
    /// </summary>
    internal interface IDataTipInternal : IDataTip
    {
        DataTipPainter Painter { get; }

        bool CanScroll(bool up);

        void Scroll(bool up);

        void ExpandItem(EvaluationResult item, Rectangle itemScreenBounds);

        bool IsItemExpanded(EvaluationResult item);

        bool IsItemExpanding(EvaluationResult item);

        void CollapseExpandedItem();
    }

    public enum DataTipState
    {
        Evaluating,
        Hidden,
        Visible,
    }

    /// <summary>
    /// What a tip shows for its expression.
    /// </summary>
    public enum DataTipEvaluationMode
    {
        /// <summary>
        /// The value of the expression itself.
        /// </summary>
        Value,

        /// <summary>
        /// The children of the expression's value (members, items).
        /// </summary>
        Children,

        /// <summary>
        /// The value, each row named by its full expression.
        /// </summary>
        ExpandableExpressions,
    }
}
