/*
 * Describes how variables differ between a target and a source, and holds one merge action per
 * variable. CreateFromDifferences gives every difference the same default action, then corrects it
 * with AdaptInvalidAction so the action does not point at a side where the variable is missing.
 * IsMergeRequired then reads the resulting actions together with the CancelMerging flag.
 */
using System.Collections.Generic;
using System.Linq;

namespace Ixdaza.CommonApi.Sharing
{
    public enum VariableDifferenceKind
    {
        None,
        DifferentValue,
        MissingInTarget,
        MissingInSource,
        Other
    }

    public enum VariablesMergeActionKind
    {
        UseFromTarget,
        UseFromSource,
        ImportWithNewName,
        Undefined
    }

    public class VariableDifference
    {
        public VariableDifference(string variableName, object targetValue, object sourceValue, VariableDifferenceKind kind)
        {
            this.VariableName = variableName;
            this.TargetValue = targetValue;
            this.SourceValue = sourceValue;
            this.Kind = kind;
        }

        public string VariableName { get; }
        public VariableDifferenceKind Kind { get; }
        public object TargetValue { get; }
        public object SourceValue { get; }

        public override string ToString()
        {
            return $"Variable: {VariableName}, Target value: {TargetValue}, Source value: {SourceValue}, Kind: {Kind}";
        }
    }

    public class VariablesMergeAction
    {
        public VariablesMergeAction(string variableName, VariableDifference originalConflict)
        {
            this.VariableName = variableName;
            this.OriginalConflict = originalConflict;
        }

        public string VariableName { get; }
        /// <summary>
        /// Left null by CreateFromDifferences; nothing in this class assigns it.
        /// </summary>
        public string NewVariableName { get; set; }
        public VariableDifference OriginalConflict { get; }
        public VariablesMergeActionKind Kind { get; set; } = VariablesMergeActionKind.Undefined;

        /// <summary>
        /// Switches an action that would take the value from the side lacking the variable.
        /// MissingInTarget with UseFromTarget becomes UseFromSource; MissingInSource with
        /// UseFromSource or ImportWithNewName becomes UseFromTarget. Returns true only when Kind
        /// changed; a null conflict or any other difference kind leaves it untouched.
        /// </summary>
        public bool AdaptInvalidAction()
        {
            if (this.OriginalConflict != null)
            {
                switch (this.OriginalConflict.Kind)
                {
                    case VariableDifferenceKind.MissingInTarget:
                        if (this.Kind == VariablesMergeActionKind.UseFromTarget)
                        {
                            this.Kind = VariablesMergeActionKind.UseFromSource;
                            return true;
                        }
                        break;

                    case VariableDifferenceKind.MissingInSource:
                        if (this.Kind == VariablesMergeActionKind.UseFromSource || this.Kind == VariablesMergeActionKind.ImportWithNewName)
                        {
                            this.Kind = VariablesMergeActionKind.UseFromTarget;
                            return true;
                        }
                        break;
                }
            }

            return false;
        }
    }

    public class VariablesMergeOptions
    {
        /// <summary>
        /// Private, so instances come only from the two factory methods.
        /// </summary>
        private VariablesMergeOptions(){}

        public static VariablesMergeOptions CreateEmpty()
        {
            return new VariablesMergeOptions();
        }

        public static VariablesMergeOptions CreateFromDifferences(IEnumerable<VariableDifference> differences, VariablesMergeActionKind defaultAction)
        {
            var options = new VariablesMergeOptions();

            // An empty sequence yields options with no actions, the same as CreateEmpty.
            foreach(var diff in differences)
            {
                var action = new VariablesMergeAction(diff.VariableName, diff);
                action.Kind = defaultAction;
                // Example: a default of UseFromSource on a MissingInSource difference is turned
                // into UseFromTarget here.
                action.AdaptInvalidAction();

                // The indexer overwrites, so with duplicate names the last difference wins instead
                // of throwing.
                options.IndividualActions[diff.VariableName] = action;
            }

            return options;
        }

        public bool CancelMerging { get; set; }
        /// <summary>
        /// True when not cancelled and at least one action does more than keep the target value; an
        /// empty dictionary, or only UseFromTarget or Undefined actions, gives false.
        /// </summary>
        public bool IsMergeRequired => !CancelMerging && this.IndividualActions.Values.Any(a => a.Kind !=  VariablesMergeActionKind.UseFromTarget && a.Kind != VariablesMergeActionKind.Undefined);
        public IDictionary<string, VariablesMergeAction> IndividualActions { get; } = new Dictionary<string, VariablesMergeAction>();
    }
}
