namespace RTE.Converters.Pdf {
using System;

  public abstract class XObject : PdfStream{

		//---------------------- fields ---------------------------
    public string ResourceKey; // used instead of PdfReference object i.e. in Resources dictionary

    //-------------------- construction -----------------------
    public XObject(string type) : base("XObject",type){ }

		//--------------------- public methods ---------------------
    public bool HasResourceKey(PdfDocument pdfdoc){
      if(pdfdoc == Document && ResourceKey != null 
        && ResourceKey.Trim() !="" && IsIndirect)
        return true;
      return false;
    } 
 }// class XObject

}// namespace
