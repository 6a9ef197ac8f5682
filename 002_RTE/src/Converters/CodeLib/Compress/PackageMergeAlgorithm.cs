/*
 * Computes code lengths within a limit for the positive weights by package-merge. Weights are
 * sorted and paired into packages once per length level, with the originals merged back in. The
 * cheapest packages are taken at levels given by the binary digits of n-1. A symbol's length is
 * how often it appears in the chosen packages.
 */
using System;
using System.Collections;

namespace RTE.Converters.CodeLib.Compress
{
	/// <summary>
	/// Package-merge algorithm builds an optimal solution for 
	/// length-limited prefix coding.
	/// </summary>
	internal class PackageMergeAlgorithm
	{
		public static int[] Solve(int[] weights, int maxLength)
		{
			ArrayList itemL = new ArrayList();
			//build initial item sets L={1,2,3,…,n}
			//only non-zero weights can form items
			for (int i = 0; i < weights.Length; i++)
			{
				int weight = weights[i];
				if (weight > 0)
				{
					Package item = new Package(i, weight);
					itemL.Add(item);
				}
			}

			// special case(a single non-zero item) need to be handled independently
			if (itemL.Count == 1)
			{
				int[] codeLength = new int[weights.Length];
				codeLength[((Package)itemL[0]).Symbol] = 1;
				return codeLength;
			}

			// n codes of at most maxLength bits require n <= 2^maxLength.
			if (itemL.Count > (1 << maxLength))
				throw new Exception("Too many symbols to be coded within " + maxLength + " bits.");

			SortSymbols(itemL);
			ArrayList sortedItemL = itemL;
			int leastIndex = sortedItemL.Count - 1;
			ArrayList diadicSequenceO = DiadicExpansion(leastIndex);

			int diadicIndex = (int)diadicSequenceO[diadicSequenceO.Count - 1];

			// Example: weights A1, B1, C2 with limit 2. At step 0 the list is AB(2), C+AB(4). At
			// step 1 it is one package, taken since n-1 = 2 = 2^1, giving lengths 2, 2, 1.
			int step = -maxLength;
			ArrayList solution = new ArrayList();

			while (true)
			{
				if (step > diadicIndex)
					throw new Exception("No solution in PackageMergeAlgorithm.");

				if (step == diadicIndex)
				{
					solution.Add(sortedItemL[0]);
					sortedItemL.RemoveAt(0);
					diadicSequenceO.RemoveAt(diadicSequenceO.Count - 1);
					if (diadicSequenceO.Count == 0) break;
					diadicIndex = (int)diadicSequenceO[diadicSequenceO.Count - 1];
				}

				step++;

				// Below step 0 the originals are merged back in after packaging; from step 0 on
				// only packages are paired, and an odd last entry is dropped.
				int count = step < 0 ? itemL.Count : 0;
				sortedItemL = PACKAGE(sortedItemL, count);

				if (step < 0)
					MERGE(sortedItemL, itemL);
			}

			return ConvertToCodeLengths(weights.Length, solution);
		}

		private static int[] ConvertToCodeLengths(int count, ArrayList solution)
		{
			int[] codeLengths = new int[count];
			foreach (Package package in solution)
			{
				CountSymbols(package, codeLengths);
			}
			return codeLengths;
		}

		private static ArrayList PACKAGE(ArrayList items, int count)
		{
			int n = items.Count / 2;
			ArrayList packages = new ArrayList(n + count);
			for (int j = 0; j < n; j++)
			{
				Package package = new Package((Package)items[2 * j], (Package)items[2 * j + 1]);
				packages.Add(package);
			}
			return packages;
		}

		private static void MERGE(ArrayList packages, ArrayList items)
		{
			packages.AddRange(items);
			SortPackage(packages);
		}

		private static void SortPackage(ArrayList packages)
		{
			packages.Sort(new PackageCompare());
		}

		private static void SortSymbols(ArrayList items)
		{
			items.Sort(new PackageCompare());
		}

		private static void CountSymbols(Package package, int[] codeLengths)
		{
			if (package.Symbol == -1)
			{
				CountSymbols(package.LeftChild, codeLengths);
				CountSymbols(package.RightChild, codeLengths);
			}
			else
			{
				codeLengths[package.Symbol]++;
			}
		}

		/// <summary>
		/// Lists the exponents of x's binary digits from highest to lowest, e.g. 5 gives 2, 0; the
		/// check raises an exponent that came out one below an exact power of two.
		/// </summary>
		private static ArrayList DiadicExpansion(int x)
		{
			ArrayList diadicSequence = new ArrayList();
			while (x > 0)
			{
				int powerOfTwo = (int)Math.Log(x, 2);
				int base_ = (int)Math.Pow(2, powerOfTwo);
				if (base_ * 2 == x)
				{
					powerOfTwo++;
					base_ *= 2;
				}
				x = x - base_;
				diadicSequence.Add(powerOfTwo);
			}
			return diadicSequence;
		}
	}

	class PackageCompare : IComparer
	{
		/// <summary>
		/// Ties on weight put the shallower package first.
		/// </summary>
		int IComparer.Compare(object x, object y)
		{
			Package p1 = (Package)x; Package p2 = (Package)y;
			if (p1.Weight == p2.Weight)
			{
				// When weights are equal, the one with less height goes ahead
				return p1.Height - p2.Height;
			}
			return p1.Weight - p2.Weight;
		}
	}
}
