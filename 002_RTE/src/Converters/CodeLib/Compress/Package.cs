using System;

namespace RTE.Converters.CodeLib.Compress
{
	/// <summary>
	/// A package is a binary tree whose leaves are items and whose internal 
	/// nodes are collections of items (T1+T2)
	/// </summary>
	internal class Package
	{
		/// <summary>
		/// For an item, the symbol's weight; for a package, the sum of its two children.
		/// </summary>
		public int Weight;
		public int Height;
		/// <summary>
		/// -1 marks a package; only items carry a symbol index of 0 or more.
		/// </summary>
		public int Symbol;

		public Package LeftChild;
		public Package RightChild;

		public Package(int symbol, int weight)
		{
			this.Height = 0;
			this.Weight = weight;
			this.Symbol = symbol;
		}

		public Package(Package subPackage1, Package subPackage2)
		{
			this.Symbol = -1;
			this.LeftChild = subPackage1;
			this.RightChild = subPackage2;
			this.Weight = subPackage1.Weight + subPackage2.Weight;
			// Height is used only to break ties when sorting, so that shallower packages come
			// before deeper ones of equal weight.
			this.Height = Math.Max(subPackage1.Height, subPackage2.Height) + 1;
		}
	}
}
