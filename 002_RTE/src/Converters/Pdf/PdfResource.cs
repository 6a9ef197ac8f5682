/*
 * Builds a Resources dictionary that maps resource names to fonts, external objects and graphics
 * states, plus plain accessors for the other resource categories. Each Add method files its object
 * under its ResourceKey. It throws unless the object is indirect, has a key and is contained in
 * its own document. A second object with the same key replaces the first. The Font, XObject and
 * ExtGState getters create an empty sub-dictionary on first read, so Output clears any that stayed
 * empty before the dictionary is written.
 */
namespace RTE.Converters.Pdf {
using System;
using RTE.Converters.CodeLib;

//////////////////////////////////////////////////////////////
//
// PdfResource   !!!!It's an element in page dictionary!!!!!
// 
// also it may be the value of XObject key
//
		
public class PdfResource : PdfDictionary{

	//-----------------public methods--------------    	
	public void AddFont(PdfFont font){
		if(font.IsIndirect && font.ResourceKey != null 
				  && font.Document.Contains(font))
			Font[font.ResourceKey] = font;
		else
			throw new Exception("Not an indirect PdfFont.");
	}
	public void AddXObject(XObject xobj){
		if(xobj.IsIndirect && xobj.ResourceKey != null 
				  && xobj.Document.Contains(xobj)){
			XObject[xobj.ResourceKey] = xobj;
		}
		else{
			throw new Exception("Not an indirect XObject.");
		}
	}	
  
  public void AddExtGraphicsState(ExtGraphicsState extGState){
    if(extGState.IsIndirect && extGState.ResourceKey != null 
          && extGState.Document.Contains(extGState)){
      ExtGState[extGState.ResourceKey] = extGState;
    }
    else{
      throw new Exception("Not an indirect ExtGraphicsState.");
    }    
  }
       
 	public override void Output(PdfWriter writer){
 		// Reading Count goes through that creating getter, so an absent sub-dictionary is first
 		// created empty and then set to null here.
 		if(Font.Count == 0){ 
 			Font = null;
 		}
    if(ExtGState.Count == 0){ 
      ExtGState = null;
    }
    if(this.XObject.Count == 0){ 
      this.XObject = null;
    }
    base.Output(writer);
 	} 
 	       
 	//---------------properties----------------- 		
 	public PdfDictionary ExtGState{
		get{ 
			PdfDictionary gs = this["ExtGState"] as PdfDictionary; 
			if(gs == null){
				gs = new PdfDictionary();
				this["ExtGState"] = gs;			
			}
			return gs;
		}
		set{	
			this["ExtGState"] = value;
		}
	}

  public PdfDictionary ColorSpace{
    get{ 
      // Unlike Font, XObject and ExtGState, this accessor returns null when the entry is absent.
      return this["ColorSpace"] as PdfDictionary; 
    }
    set{
      this["ColorSpace"] = value;      
    }
  }  

  public PdfDictionary Pattern{
    get{ 
      return this["Pattern"] as PdfDictionary; 
    }
    set{
      this["Pattern"] = value;      
    }
  }  

  public PdfDictionary Shading{
    get{ 
      return this["Shading"] as PdfDictionary; 
    }
    set{
      this["Shading"] = value;      
    }
  }  

  public PdfDictionary XObject{
    get{ 
      PdfDictionary objs = this["XObject"] as PdfDictionary; 
			if(objs == null){
				objs = new PdfDictionary();
				this["XObject"] = objs;			
			}
			return objs;
    }
    set{
      this["XObject"] = value;      
    }
  }
  
	public PdfDictionary Font{
		get{ 
			PdfDictionary font = this["Font"] as PdfDictionary; 
			if(font == null){
				font = new PdfDictionary();
				this["Font"] = font;			
			}
			return font;
		}
		set{	
			this["Font"] = value;
		}
	}

  public PdfArray ProcSet{
    get{ 
      // ProcSet is an array rather than a dictionary, and it also returns null when absent.
      return this["ProcSet"] as PdfArray; 
    }
    set{
      this["ProcSet"] = value;      
    }
  }
  
  public PdfDictionary Properties{
    get{ 
      return this["Properties"] as PdfDictionary; 
    }
    set{
      this["Properties"] = value;      
    }
  }
} // class PdfResource

}// namespace
