using System.Collections;

namespace RTE.Converters.CodeLib.Compress
{
	/// <summary>
	/// A single node will be contained in either an internal node or a leaf node, The tree 
	/// is composed by the internal nodes. Internal nodes own the leaf nodes.
	/// A node has no parent. This simplifies the binary tree structure, but you can arrange 
	/// a data structure composed by only internal nodes if you need to adapt this structure 
	/// to huffman tree or canonical huffman tree.
	/// </summary>
	internal class BinaryTree
	{
		public BinaryTreeNode Root;

		public BinaryTree(BinaryTreeNode root)
		{
			this.Root = root;
		}

		/// <summary>
		/// Recurses depth first with child 0 before child 1, appending the child index to the code
		/// string, so codes come out as strings of '0' and '1' in left-to-right leaf order.
		/// </summary>
		private IEnumerable ListSymbolCodes(BinaryTreeNode node, string code)
		{
			ArrayList codes = new ArrayList();

			if (node is BinaryTreeLeafNode)
			{
				codes.Add(new Pair(((BinaryTreeLeafNode)node).Symbol, code));
			}
			else if (node is BinaryTreeInternalNode)
			{
				BinaryTreeInternalNode internalNode = node as BinaryTreeInternalNode;

				for (int i = 0; i < internalNode.ChildNodes.Length; i++)
				{
					foreach (Pair pair in ListSymbolCodes(internalNode.ChildNodes[i], code + i))
					{
						codes.Add(pair);
					}
				}
			}
			else
			{
				//NULL LEAF
			}
			return codes;
		}

		/// <summary>
		/// Returns Pair(symbol, depth) for each leaf; a null child contributes nothing, so an
		/// incomplete tree simply yields fewer pairs.
		/// </summary>
		public IEnumerable GetSymbolCodeLengths()
		{
			return ListSymbolCodeLengths(Root, 0);
		}

		/// <summary>
		/// The root counts as depth 0, so a leaf directly under the root reports length 1.
		/// </summary>
		private IEnumerable ListSymbolCodeLengths(BinaryTreeNode node, int codeLength)
		{
			ArrayList codes = new ArrayList();

			if (node is BinaryTreeLeafNode)
			{
				codes.Add(new Pair(((BinaryTreeLeafNode)node).Symbol, codeLength));
			}
			else if (node is BinaryTreeInternalNode)
			{
				BinaryTreeInternalNode internalNode = node as BinaryTreeInternalNode;

				for (int i = 0; i < internalNode.ChildNodes.Length; i++)
				{
					foreach (Pair pair in ListSymbolCodeLengths(internalNode.ChildNodes[i], codeLength + 1))
					{
						codes.Add(pair);
					}
				}
			}
			else
			{
				//NULL LEAF
			}
			return codes;
		}
	}

	internal abstract class BinaryTreeNode
	{
		protected BinaryTreeNode()
		{
		}
	}

	internal class BinaryTreeInternalNode : BinaryTreeNode
	{
		/// <summary>
		/// Always two children: index 0 for a 0 bit, index 1 for a 1 bit. A slot may stay null when
		/// the code set is incomplete.
		/// </summary>
		public BinaryTreeNode[] ChildNodes = new BinaryTreeNode[2];

		public BinaryTreeInternalNode()
			: base()
		{
		}
	}

	internal class BinaryTreeLeafNode : BinaryTreeNode
	{
		public int Symbol;

		public BinaryTreeLeafNode(int symbol)
		{
			this.Symbol = symbol;
		}
	}
}
