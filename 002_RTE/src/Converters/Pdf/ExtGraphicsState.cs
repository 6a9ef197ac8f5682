/*
 * Exposes the entries of a PDF graphics-state parameter dictionary (type ExtGState) as typed
 * properties. Each getter casts the stored entry to the expected PDF type. It falls back to a
 * fixed value when the entry is missing or of another type. Each setter replaces the entry with a
 * newly built PDF object. SetShapeFactor and SetOpacity write the same CA or ca entry but set AIS
 * in opposite ways, so the call made last decides how that number is read. HasResourceKey reports
 * whether the state can be referenced by name from a given document's resources.
 */
namespace RTE.Converters.Pdf {
using System;

	//---------------------------------------------------------
	//
	// ExtGraphicsState
	//
	public class ExtGraphicsState : PdfDictionary{
	  /// <summary>
	  /// Name under which PdfResource.AddExtGraphicsState files this state; HasResourceKey also
	  /// requires it to contain non-whitespace text.
	  /// </summary>
	  public string ResourceKey;

	  public ExtGraphicsState() : base("ExtGState"){ }

	  public double LineWidth{
	    get{
	      // An LW entry stored as anything other than a PdfReal makes the as-cast null, so the
	      // getter reports 1 instead of that stored value.
	      PdfReal w = this["LW"] as PdfReal;
	      if(w != null){
	        return w.Value;
	      }
	      return 1;//default value
	    }
	    set{this["LW"] = new PdfReal(value);}
	  }
	
	  public LineCapStyle LineCap{
	    get{
	      PdfInteger i = this["LC"] as PdfInteger;
	      if(i != null){
	        // The integer is cast to the enum without a range check, so an out-of-range number
	        // comes back as an unnamed enum value.
	        return (LineCapStyle)i.Value;
	      }
	      return LineCapStyle.Butt;//default value
	    }
	    set{this["LC"] = new PdfInteger(Convert.ToInt32(value));}
	  }
	
	  public LineJoinStyle LineJoin{
	    get{
	      PdfInteger i = this["LJ"] as PdfInteger;
	      if(i != null){
	        return (LineJoinStyle)i.Value;
	      }
	      return LineJoinStyle.Round;//default value
	    }
	    set{this["LJ"] = new PdfInteger(Convert.ToInt32(value));}
	  }
	
	  public double MiterLimit{
	    get{
	      PdfReal r = this["ML"] as PdfReal;
	      if(r!=null){
	        return r.Value;
	      }
	      return 0;//default value
	    }
	    set{this["ML"] = new PdfReal(value);}
	  }
	
	  public LineDashPattern LineDashPattern{ // no default value
	    get{return this["D"] as LineDashPattern;}
	    set{this["D"] = value;}
	  }
	
	  public RenderingIntent RenderingIntent{
	    get{
	      PdfName name = this["RI"] as PdfName;
	      if(name != null){
	        // Enum.Parse is case-sensitive here and throws ArgumentException for a name that
	        // matches no RenderingIntent member; the setter writes value.ToString(), which is the
	        // member name, so values it stores parse back.
	        return (RenderingIntent)Enum.Parse(typeof(RenderingIntent),name.Name);
	      }
	      return RenderingIntent.AbsoluteColorimetric;//default value
	    }
	    set{ this["RI"] = new PdfName(value.ToString());}
	  }
	
	  public double CA{ // only for stroking operations
	    get{
	      PdfReal r = this["CA"] as PdfReal;
	      if(r != null){
	        return r.Value;
	      }
	      return 1;//default value
	    }
	    set{this["CA"] = new PdfReal(value);}
	  }
	
	  public double ca{ // only for non-stroking operations
	    get{
	      PdfReal r = this["ca"] as PdfReal;
	      if(r != null){
	        return r.Value;
	      }
	      return 1;//default value
	    }
	    set{this["ca"] = new PdfReal(value);}
	  }
	
	  public bool AIS{
	    get{
	      PdfBoolean b = this["AIS"] as PdfBoolean;
	      if(b != null){
	        return b.Value;
	      }
	      return false;//default value
	    }
	    set{this["AIS"] = new PdfBoolean(value);}
	  }
	
	  public bool TextKnockout{
	    get{
	      PdfBoolean b = this["TK"] as PdfBoolean;
	      if(b != null){
	        return b.Value;
	      }
	      return false;//default value
	    }
	    set{this["TK"] = new PdfBoolean(value);}
	  }
	
	  public void SetShapeFactor(double value,bool forStroke){
	    AIS = true;
	    if(forStroke)
	      CA = value;
	    else
	      ca = value;
	  }
	
	  public void SetOpacity(double value,bool forStroke){
	    AIS = false;
	    if(forStroke)
	      CA = value;
	    else
	      ca = value;
	  }
	
	  public bool HasResourceKey(PdfDocument pdfdoc){
	    if(pdfdoc == Document && ResourceKey != null 
	      && ResourceKey.Trim() !="" && IsIndirect)
	      return true;
	    return false;
	  } 
	}// class PdfExtGState
}// namespace
