using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace PCconfigToolApp.UI.Base
{
	/// <summary>
	/// A tree that selects several nodes: Ctrl+click adds or removes a node, Shift+click adds the
	/// siblings between the last node and the clicked one, a plain click selects one node.
	/// Selected nodes are drawn highlighted. Leaving the tree clears the selection unless
	/// doNotUnSelect is set.
	/// </summary>
	public class PCconfigToolBaseTreeView : TreeView
	{
		public List<TreeNode> allNodesSelected = new List<TreeNode>();

		/// <summary>
		/// The node selected last, the anchor of a Shift+click.
		/// </summary>
		public TreeNode m_lastNode;

		/// <summary>
		/// Set while a message box has the focus, so that the selection stays.
		/// </summary>
		public bool doNotUnSelect = false;

		/// <summary>
		/// Makes the current SelectedNode the only selected node.
		/// </summary>
		public void addSelectedNode()
		{
			clearSelection();
			if (SelectedNode != null)
			{
				selectNode(SelectedNode);
				m_lastNode = SelectedNode;
			}
		}

		/// <summary>
		/// Removes the selected nodes from the tree (moved to the other side of a form).
		/// </summary>
		public void removeAllSelectedNodes()
		{
			foreach (TreeNode node in allNodesSelected.ToArray())
			{
				node.Remove();
			}
			clearSelection();
		}

		/// <summary>
		/// Clears the highlight of the selected nodes; they stay in the tree.
		/// </summary>
		private void clearSelection()
		{
			foreach (TreeNode node in allNodesSelected)
			{
				node.BackColor = Color.Empty;
				node.ForeColor = Color.Empty;
			}
			allNodesSelected.Clear();
		}

		protected override void OnAfterSelect(TreeViewEventArgs e)
		{
			base.OnAfterSelect(e);
			TreeNode node = e.Node;
			if (node == null)
			{
				clearSelection();
				return;
			}
			// Set in code (a drag start, for one) on a node already selected: the selection stays.
			if (e.Action == TreeViewAction.Unknown && allNodesSelected.Contains(node))
			{
				return;
			}
			if ((ModifierKeys & Keys.Control) != 0)
			{
				if (allNodesSelected.Contains(node))
				{
					allNodesSelected.Remove(node);
					node.BackColor = Color.Empty;
					node.ForeColor = Color.Empty;
				}
				else
				{
					selectNode(node);
				}
			}
			else if ((ModifierKeys & Keys.Shift) != 0 && m_lastNode != null && m_lastNode.Parent == node.Parent
				&& m_lastNode.TreeView == this)
			{
				TreeNodeCollection siblings = node.Parent == null ? Nodes : node.Parent.Nodes;
				int from = System.Math.Min(m_lastNode.Index, node.Index);
				int to = System.Math.Max(m_lastNode.Index, node.Index);
				for (int i = from; i <= to; i++)
				{
					if (!allNodesSelected.Contains(siblings[i]))
					{
						selectNode(siblings[i]);
					}
				}
			}
			else
			{
				clearSelection();
				selectNode(node);
			}
			m_lastNode = node;
		}

		protected override void OnLostFocus(System.EventArgs e)
		{
			base.OnLostFocus(e);
			if (!doNotUnSelect)
			{
				clearSelection();
			}
		}

		private void selectNode(TreeNode node)
		{
			allNodesSelected.Add(node);
			node.BackColor = SystemColors.Highlight;
			// Mono draws the SelectedNode of a tree without focus on the tree's BackColor, so its
			// text keeps the tree's colour.
			node.ForeColor = node == SelectedNode ? Color.Empty : SystemColors.HighlightText;
		}
	}
}
