/*
 * Holds canonical Huffman code lengths and their codes, plus a decoding tree built from them.
 * FromCodeLengths builds that tree, so ReadSymbol works only on its instances. FromSymbolWeights
 * derives length-limited lengths by package-merge and records the weighted path length. It builds
 * no tree, so its instances serve WriteSymbol.
 */
using System;
using System.Collections;

namespace RTE.Converters.CodeLib.Compress
{
	/// <summary>
	/// Huffman tree is used to encode and decode the bit stream.
	/// Generated from code lengths or symbol weights.
	/// </summary>
	internal class HuffmanTree
	{
		public int[] CodeLengths;
		private int[] Codes;
		private BinaryTree Tree;
		public int WeightedPathLength;

		public int[] SymbolWeights;

		public HuffmanTree(int[] codeLengths)
		{
			this.CodeLengths = codeLengths;
			this.Codes = DeflateHuffmanCoding.AssignCodes(codeLengths);
		}

		public static HuffmanTree FromCodeLengths(int[] codeLengths)
		{
			HuffmanTree tree = new HuffmanTree(codeLengths);
			tree.BuildTree();
			return tree;
		}

		/// <summary>
		/// Walks from the root one bit per level, 0 to the first child and 1 to the second, until
		/// it reaches a leaf; running out of bits throws.
		/// </summary>
		public int ReadSymbol(BitStream input)
		{
			long initial = input.Position;
			int initialBitPosition = input.bitsRead;

			BinaryTreeNode node = Tree.Root;
			while (node is BinaryTreeInternalNode)
			{
				int bit = input.ReadBit();
				if (bit == -1)
					throw new Exception("data corupted");
				node = ((BinaryTreeInternalNode)node).ChildNodes[bit];
			}

			return ((BinaryTreeLeafNode)node).Symbol;
		}

		public void WriteSymbol(BitStream output, int symbol)
		{
			output.WriteBitsBigEndian(Codes[symbol], CodeLengths[symbol]);
		}

		private void BuildTree()
		{
			BinaryTreeInternalNode rootNode = new BinaryTreeInternalNode();

			for (int i = 0; i < Codes.Length; i++)
			{
				int codeLength = CodeLengths[i];
				if (codeLength == 0) continue;
				int code = Codes[i];
				// On a little-endian platform ba[k] is bit k of code, so the path follows the
				// code's bits from most significant down and the leaf takes bit 0: code 5 of
				// length 3 goes 1, 0, then leaf at 1.
				BitArray ba = new BitArray(BitConverter.GetBytes(code));

				//Add internal nodes to create a path to leaf node
				BinaryTreeInternalNode internalNode = rootNode;
				for (int j = 0; j < codeLength - 1; j++)
				{
					internalNode = CreateInternalNode(internalNode, Convert.ToInt32(ba[codeLength - 1 - j]));
				}

				//Add leaf node to the tree
				BinaryTreeLeafNode leafNode = new BinaryTreeLeafNode(i);
				internalNode.ChildNodes[Convert.ToInt32(ba[0])] = leafNode;
			}
			Tree = new BinaryTree(rootNode);
		}

		/// <summary>
		/// Reuses an existing internal child so codes with a shared prefix share nodes; a leaf in
		/// the slot means one code is a prefix of another, which throws.
		/// </summary>
		private static BinaryTreeInternalNode CreateInternalNode(BinaryTreeInternalNode parent, int index)
		{
			if (parent.ChildNodes[index] == null)
			{
				parent.ChildNodes[index] = new BinaryTreeInternalNode();
			}

			if (parent.ChildNodes[index] is BinaryTreeInternalNode)
			{
				return parent.ChildNodes[index] as BinaryTreeInternalNode;
			}
			else
			{
				throw new Exception("Inconsistent Huffman tree structure.");
			}
		}

		public static int Round = 0; public static int round = 300;
		public static HuffmanTree FromSymbolWeights(MultiSetInt symbolSet, int lengthLimit)
		{
			// An empty set yields one symbol of length 0 and no weights.
			if (symbolSet.Count == 0)
			{//NULL Tree
				int[] cl = new int[1];
				HuffmanTree t = new HuffmanTree(cl);
				t.SymbolWeights = new int[0];
				return t;
			}

			// Weights are laid out by symbol value, zero for symbols absent from the set.
			int maxIndex = Algorithm.MaximumEnumerable(symbolSet.Items);
			int[] sw = new int[maxIndex + 1];
			for (int i = 0; i <= maxIndex; i++)
			{
				if (symbolSet.Contains(i))
				{
					sw[i] = symbolSet.GetOccur(i);
				}
			}

			return FromSymbolWeights(sw, lengthLimit);
		}

		public static HuffmanTree FromSymbolWeights(int[] symbolWeights, int lengthLimit)
		{
			int[] codeLengths = PackageMergeAlgorithm.Solve(symbolWeights, lengthLimit);

			HuffmanTree tree = new HuffmanTree(codeLengths);
			tree.SymbolWeights = symbolWeights;
			tree.WeightedPathLength = CalculateWeightedPathLength(symbolWeights, codeLengths);

			return tree;
		}

		/// <summary>
		/// Example: weights 3,1,1 with lengths 1,2,2 give 3+2+2 = 7.
		/// </summary>
		public static int CalculateWeightedPathLength(int[] symbolWeights, int[] codeLengths)
		{
			int path = 0;
			for (int i = 0; i < symbolWeights.Length; i++)
			{
				path += symbolWeights[i] * codeLengths[i];
			}
			return path;
		}
	}
}
