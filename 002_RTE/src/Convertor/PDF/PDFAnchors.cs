using System;
using System.Collections;

namespace RTE.Convertor.PDF
{
	/// <summary>
	/// Collection of the PdfAnchor items.
	/// </summary>
	public class PDFAnchors:CollectionBase
	{
		/// <summary>
		/// Adds an instance of the PdfAnchor object to the end of the collection. 
		/// </summary>
		/// <param name="anchor">The PdfAnchor to be added to the end of the collection.</param>
		/// <returns></returns>
		public int Add(PDFAnchor anchor)
		{
			return List.Add(anchor);
		}
		
		/// <summary>
		/// The getter casts each item, so only PDFAnchor objects may be stored in the list.
		/// </summary>
		public PDFAnchor this[int index]
		{
			get
			{
				return((PDFAnchor)List[index]);
			}
			set
			{
				List[index]=value;
			}
		}
		/// <summary>
		/// Linear, case-sensitive search that returns the first anchor with a matching ID, or -1
		/// when none matches.
		/// </summary>
		public int IndexOf(String id)
		{
			int index=-1;
			for(int i=0;i<Count;i++)
			{
				if(this[i].ID==id)
				{
					index=i;
					break;
				}
			}
			return index;
		}
	}
}
