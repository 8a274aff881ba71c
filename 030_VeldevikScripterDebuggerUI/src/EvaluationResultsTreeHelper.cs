using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// Options of <see cref="EvaluationResultsTreeController.EvaluateExpressionsAsync"/>.
    /// </summary>
    [Flags]
    public enum EvaluationResultsTreeControllerOptions
    {
        None = 0,

        /// <summary>
        /// Nodes expanded before the evaluation are expanded again, found by their path of names.
        /// </summary>
        PreserveExpandedNodes = 1,
    }

    /// <summary>
    /// The images of evaluation results, named as <see cref="EvaluationResultsTreeHelper.GetImageName"/>
    /// gives them. They are read from the assembly's resources; a missing one is blank.
    /// </summary>
    public class EvaluationResultsTreeImages
    {
        internal static readonly string[] ImageNames =
        {
            "FieldPrivate", "FieldProtected", "FieldPublic", "Icon", "Namespace", "PropertyPrivate", "PropertyProtected", "PropertyPublic",
        };

        public EvaluationResultsTreeImages()
        {
            ImageList = new ImageList { ColorDepth = ColorDepth.Depth32Bit, ImageSize = new Size(16, 16) };
            foreach (var name in ImageNames)
                ImageList.Images.Add(name, LoadImage("Veldevik.Scripter.Debugger.UI.Resources.Evaluation." + name));
        }

        public ImageList ImageList { get; private set; }

        private static Image LoadImage(string resourceName)
        {
            foreach (var suffix in new[] { "", ".png", ".bmp" })
            {
                var stream = typeof(EvaluationResultsTreeImages).Assembly.GetManifestResourceStream(resourceName + suffix);
                if (stream != null)
                {
                    using (stream)
                    using (var image = Image.FromStream(stream))
                        return new Bitmap(image);
                }
            }
            return new Bitmap(16, 16);
        }
    }

    /// <summary>
    /// Builds and reads the nodes of evaluation result trees: a node's Tag is its result, and a
    /// node whose children are not evaluated yet holds one placeholder child.
    /// </summary>
    public static class EvaluationResultsTreeHelper
    {
        private static readonly object evaluateOnExpandMarker = new object();
        private static readonly object evaluationInProgressMarker = new object();

        public static EvaluationResult GetResultFromNode(TreeNode node)
        {
            return node == null ? null : node.Tag as EvaluationResult;
        }

        public static void ClearAndAddEvaluationInProgressNode(TreeNodeCollection nodes, EvaluationResultsTreeImages images)
        {
            nodes.Clear();
            nodes.Add(new TreeNode("Evaluating...")
            {
                Tag = evaluationInProgressMarker,
                ImageKey = "Icon",
                SelectedImageKey = "Icon",
                ForeColor = SystemColors.GrayText,
            });
        }

        public static bool IsNodeToBeEvaluatedOnExpand(TreeNode node)
        {
            return node.Nodes.Count == 1 && node.Nodes[0].Tag == evaluateOnExpandMarker;
        }

        public static void MakeNodeToBeEvaluatedOnExpand(TreeNode node)
        {
            node.Nodes.Clear();
            node.Nodes.Add(new TreeNode(string.Empty) { Tag = evaluateOnExpandMarker });
        }

        /// <summary>
        /// A node for a result: "name = value" for a value, "name: error" for an error, the name
        /// for a group. Roots are named by their expression.
        /// </summary>
        public static TreeNode MakeResultNode(EvaluationResult result, EvaluationResultsTreeImages images, bool isRootNode)
        {
            var name = isRootNode ? result.Expression : result.Name;
            string text;
            string toolTip = null;
            var expandable = false;

            var value = result as ValueEvaluationResult;
            var error = result as ErrorEvaluationResult;
            var group = result as GroupEvaluationResult;
            if (value != null)
            {
                text = string.Format("{0} = {1}", name, value.ValueString);
                toolTip = value.Metadata.TypeFullName;
                expandable = value.HasChildren;
            }
            else if (error != null)
            {
                text = string.Format("{0}: {1}", name, error.ErrorMessage);
            }
            else if (group != null)
            {
                text = name;
                toolTip = group.Description;
                expandable = true;
            }
            else
            {
                text = name;
            }

            var imageName = GetImageName(result);
            var node = new TreeNode(text)
            {
                Tag = result,
                Name = name,
                ImageKey = imageName,
                SelectedImageKey = imageName,
                ToolTipText = toolTip,
            };
            if (error != null)
                node.ForeColor = Color.Firebrick;
            if (expandable)
                MakeNodeToBeEvaluatedOnExpand(node);
            return node;
        }

        /// <summary>
        /// The names of the results from the root to the node, for finding the same node after a
        /// new evaluation.
        /// </summary>
        public static string GetNodePath(TreeNode node)
        {
            var names = new List<string>();
            for (var current = node; current != null; current = current.Parent)
            {
                var result = GetResultFromNode(current);
                names.Add(result != null ? result.Expression : current.Text);
            }
            names.Reverse();
            return string.Join("\u001f", names);
        }

        /// <summary>
        /// The image of a result: a field or property image by visibility, Namespace for a group,
        /// Icon for an error.
        /// </summary>
        public static string GetImageName(EvaluationResult result)
        {
            if (result is GroupEvaluationResult)
                return "Namespace";
            var value = result as ValueEvaluationResult;
            if (value == null)
                return "Icon";

            var kind = value.Metadata.MemberKind == EvaluatedMemberKind.Property ? "Property" : "Field";
            switch (value.Metadata.Visibility)
            {
                case EvaluatedMemberVisibility.Private:
                case EvaluatedMemberVisibility.Internal:
                    return kind + "Private";
                case EvaluatedMemberVisibility.Protected:
                    return kind + "Protected";
                default:
                    return kind + "Public";
            }
        }
    }
}
