/*
 * Files each page label range in a number tree keyed by its PageIndex, so ranges are written
 * sorted by their starting page.
 */
namespace RTE.Converters.Pdf {
using RTE.Converters.CodeLib;

//------------------------------------------------------------------
//
// PdfPageLabels
//
public class PdfPageLabels : PdfNumberTree{
		
	//------------- public methods ----------------
	public void Add(PageLabelRange range){
		Add(range.PageIndex,range);
	}
}// class PdfPageLabels
}// namespace
