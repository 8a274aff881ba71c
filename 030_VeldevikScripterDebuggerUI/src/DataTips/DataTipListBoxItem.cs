/*
 * Immutable row model that pairs an EvaluationResult with the name and value texts shown for it,
 * its image index and whether it can expand. ToString returns the name, which the base list's
 * default drawing prints.
 */
namespace Veldevik.Scripter.Debugger.UI.DataTips
{
    using Debugger.ExpressionEvaluation;

    internal class DataTipListBoxItem
    {
        public DataTipListBoxItem(EvaluationResult data, string name, string value, int imageIndex, bool hasChildren)
        {
            this.Data = data;
            this.Name = name;
            this.Value = value;
            this.ImageIndex = imageIndex;
            this.HasChildren = hasChildren;
        }

        public EvaluationResult Data { get; private set; }
        public string Name { get; private set; }
        public string Value { get; private set; }
        public int ImageIndex { get; private set; }
        public bool HasChildren { get; private set; }

        /// <summary>
        /// A string representation of this item.
        /// </summary>
        public override string ToString() => this.Name;
    }
}
