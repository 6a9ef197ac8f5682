/*
 * An LZW dictionary entry: its string is the entry at RefIndex extended by Symbol, and RefIndex -1
 * marks a single-byte root.
 */
namespace RTE.Converters.CodeLib.Compress.LempelZivWelch
{
	internal struct TableEntry
	{
		public int RefIndex;
		public int Symbol;

		public TableEntry(int symbol)
		{
			this.Symbol = symbol;
			this.RefIndex = -1;
		}

		public TableEntry(int symbol, int refIdnex)
		{
			this.Symbol = symbol;
			this.RefIndex = refIdnex;
		}

		/// <summary>
		/// Equality compares both fields, which the encoder's Hashtable lookups by entry depend on.
		/// </summary>
		public override bool Equals(object obj)
		{
			return this.Symbol == ((TableEntry)obj).Symbol && this.RefIndex == ((TableEntry)obj).RefIndex;
		}

		public override int GetHashCode()
		{
			if(RefIndex != -1)
			return RefIndex + Symbol;
			else
			return -Symbol;
		}

		public override string ToString()
		{
			return string.Format("{0}+{1}", RefIndex, Symbol);
		}

	}
}
