/*
 * Fills a WinForms tree with expression evaluation results and loads a node's child results lazily
 * when it is expanded. Every evaluation, whether a full root refresh or a single expand, runs
 * through PerformEvaluationTransaction. That method cancels any evaluation still running, creates
 * the shared cancellation source and reports state changes through the callback.
 * EvaluateRecursivelyAsync replaces a node collection with result nodes, and on a root refresh it
 * re-evaluates and re-expands nodes whose paths were expanded before. A counter of started
 * transactions lets a cancelled root refresh tell whether a newer evaluation has replaced it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Veldevik.Common;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;

namespace Veldevik.Scripter.Debugger.UI
{
	public class EvaluationResultsTreeController : IDisposable
	{
		private readonly Action onStateChanged;
		private IExpressionEvaluator evaluator;
		private TreeView treeView;
		/// <summary>
		/// Volatile because CancelEvaluationAsync polls it while it waits for the cancelled
		/// evaluation's finally block to clear it.
		/// </summary>
		private volatile bool evaluationInProgress;
		private CancellationTokenSource cancellationTokenSource = null;
		private EvaluationResultsTreeImages images;
		/// <summary>
		/// Incremented once at each transaction start and never reset.
		/// </summary>
		private int transactionCount;

		public EvaluationResultsTreeController(
			IExpressionEvaluator evaluator,
			TreeView treeView,
			Action onStateChanged)
		{
			this.evaluator = evaluator;
			this.treeView = treeView;
			this.onStateChanged = onStateChanged;

			treeView.BeforeExpand += TreeView_BeforeExpand;
			InitializeImages(treeView);
		}

		public bool IsEvaluationInProgress
		{
			get { return evaluationInProgress; }
		}

		public bool IsCancellationRequested
		{
			get
			{
				return (cancellationTokenSource != null) && cancellationTokenSource.IsCancellationRequested;
			}
		}

		public EvaluationResult GetResultFromNode(TreeNode node)
		{
			return EvaluationResultsTreeHelper.GetResultFromNode(node);
		}

		public async Task EvaluateExpressionsAsync(
			IEnumerable<string> rootExpressions, EvaluationResultsTreeControllerOptions options)
		{
			int transactionCountAtStart = transactionCount;
			try
			{
				// Paths are collected before the next line clears the tree. A set lets each
				// matched path be removed, so each path is re-expanded once.
				var expandedNodePaths = new HashSet<string>(
					(options & EvaluationResultsTreeControllerOptions.PreserveExpandedNodes) != 0
					? GetExpandedNodePaths()
					: Enumerable.Empty<string>());

				EvaluationResultsTreeHelper.ClearAndAddEvaluationInProgressNode(treeView.Nodes, images);
				// The lambda reads cancellationTokenSource.Token only when it runs, after the
				// transaction has created the new source. Roots are evaluated one after another,
				// and an OperationCanceledException from any of them skips the rest.
				await PerformEvaluationTransaction(() =>
					EvaluateRecursivelyAsync(
						async () =>
						{
							var results = new List<EvaluationResult>();

							foreach (string expression in rootExpressions)
								results.Add(await evaluator.EvaluateExpressionAsync(expression, cancellationTokenSource.Token));

							return results;
						},
						treeView.Nodes, expandedNodePaths, true));
			}
			catch (OperationCanceledException)
			{
				// A root evaluation cancelled without a newer evaluation starting leaves an empty
				// tree rather than a partial one.
				if (transactionCount == transactionCountAtStart + 1)
					treeView.Nodes.Clear();
			}
		}

		public async Task CancelEvaluationAsync()
		{
			if (!IsEvaluationInProgress)
				return;

			// Only signals cancellation; the running transaction clears the flag itself in its
			// finally block.
			cancellationTokenSource.Cancel();
			onStateChanged();

			// Polls every 10 ms, and the second onStateChanged call reports the finished state
			// once the flag is clear.
			while (IsEvaluationInProgress)
				await Task.Delay(10);

			onStateChanged();
		}

		public void Dispose()
		{
			Dispose(true);
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing && (treeView != null))
			{
				treeView.BeforeExpand -= TreeView_BeforeExpand;
				treeView = null;
			}
		}

		private void InitializeImages(TreeView treeView)
		{
			images = new EvaluationResultsTreeImages();
			treeView.ImageList = images.ImageList;
		}

		private IEnumerable<string> GetExpandedNodePaths()
		{
			var result = new List<string>();
			GetExpandedNodePathsRecursive(treeView.Nodes, result);
			return result;
		}

		private void GetExpandedNodePathsRecursive(TreeNodeCollection nodes, List<string> result)
		{
			foreach (TreeNode node in nodes)
			{
				// Only expanded nodes are descended into, so an expanded node under a collapsed
				// parent is not recorded.
				if (node.IsExpanded)
				{
					result.Add(EvaluationResultsTreeHelper.GetNodePath(node));
					GetExpandedNodePathsRecursive(node.Nodes, result);
				}
			}
		}

		private async void TreeView_BeforeExpand(object sender, TreeViewCancelEventArgs e)
		{
			var node = e.Node;

			if (EvaluationResultsTreeHelper.IsNodeToBeEvaluatedOnExpand(node))
			{
				try
				{
					await PerformEvaluationTransaction(() =>
						EvaluateRecursivelyAsync(
							() => evaluator.EvaluateChildrenAsync(
								EvaluationResultsTreeHelper.GetResultFromNode(node).Expression,
								cancellationTokenSource.Token),
							node.Nodes, new HashSet<string>(), false));

					// This handler returned to the event at its first await, so the node is
					// expanded again once its children are in place.
					node.Expand();
				}
				catch (OperationCanceledException)
				{
					// A cancelled expand restores the lazy marker, so the next expand tries again.
					EvaluationResultsTreeHelper.MakeNodeToBeEvaluatedOnExpand(node);
				}
			}
		}

		private async Task EvaluateRecursivelyAsync(
			Func<Task<IEnumerable<EvaluationResult>>> getResults,
			TreeNodeCollection resultNodes,
			HashSet<string> expandedNodePaths,
			bool isRootNode)
		{
			// The placeholder stays visible while getResults is awaited, and the Clear below
			// replaces it with the results.
			EvaluationResultsTreeHelper.ClearAndAddEvaluationInProgressNode(resultNodes, images);
			var results = await getResults();

			resultNodes.Clear();
			var expandedNodesChilds = new List<TreeNode>();

			foreach (var result in results)
			{
				var node = EvaluationResultsTreeHelper.MakeResultNode(result, images, isRootNode);
				resultNodes.Add(node);

				// check also if node's children need to be expanded
				var nodePath = EvaluationResultsTreeHelper.GetNodePath(node);
				if (expandedNodePaths.Contains(nodePath))
				{
					expandedNodesChilds.Add(node);
					// Removing the path means that if two results share a path, only the first one
					// is re-expanded.
					expandedNodePaths.Remove(nodePath);
				}
			}

			foreach (var childNode in expandedNodesChilds)
			{
				try
				{
					// Nodes are handled one at a time and recursively, sharing the same path set,
					// so deeper expanded paths are restored too.
					await EvaluateRecursivelyAsync(
						() => evaluator.EvaluateChildrenAsync(
							EvaluationResultsTreeHelper.GetResultFromNode(childNode).Expression,
							cancellationTokenSource.Token),
						childNode.Nodes, expandedNodePaths, false);
				}
				catch (OperationCanceledException)
				{
					// The tree is kept when a newer evaluation cancels this one, so the node's
					// children load again on its next expand.
					EvaluationResultsTreeHelper.MakeNodeToBeEvaluatedOnExpand(childNode);
					throw;
				}

				childNode.Expand();
			}
		}

		private async Task PerformEvaluationTransaction(Func<Task> action)
		{
			// Counted before the previous evaluation is cancelled. For example, an earlier refresh
			// that started at 4 raised the count to 5, and this call raises it to 6, so the
			// earlier refresh's check of 6 against 5 fails and the tree is kept.
			transactionCount++;
			if (evaluationInProgress)
				await CancelEvaluationAsync();

			evaluationInProgress = true;
			// Must exist before action runs, because the evaluation lambdas read its Token when
			// they are invoked.
			cancellationTokenSource = new CancellationTokenSource();
			onStateChanged();

			try
			{
				await action();
			}
			finally
			{
				// Runs on success, failure or cancellation, which is what lets a waiting
				// CancelEvaluationAsync loop finish.
				evaluationInProgress = false;
				Utilities.Dispose(ref cancellationTokenSource);
				onStateChanged();
			}
		}
	}
}
