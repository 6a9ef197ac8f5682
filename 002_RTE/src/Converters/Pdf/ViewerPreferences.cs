/*
 * Gives typed access to the entries of a viewer preferences dictionary. Boolean properties read a
 * PdfBoolean and return false when the entry is missing or of another type. The other properties
 * store the enum member's name as a PdfName and read it back with Enum.Parse. They fall back to a
 * fixed member when the entry is missing. Every setter writes an entry, even for the default
 * value, and none removes one.
 */
namespace RTE.Converters.Pdf {
using System;

//
// ViewerPreferences
//
public class ViewerPreferences : PdfDictionary{
  public bool HideToolbar{
    get{
      PdfBoolean b = this["HideToolbar"] as PdfBoolean;
      if(b != null) 
        return b.Value;
      else
        return false;//default value
    }
    // Setting false still adds an explicit HideToolbar entry, which reads back the same as having
    // no entry.
    set{this["HideToolbar"] = new PdfBoolean(value);}
  }

  public bool HideMenubar{
    get{
      PdfBoolean b = this["HideMenubar"] as PdfBoolean;
      if(b != null) 
        return b.Value;
      else
        return false;//default value
    }
    set{this["HideMenubar"] = new PdfBoolean(value);}
  }

  public bool HideWindowUI{
    get{
      PdfBoolean b = this["HideWindowUI"] as PdfBoolean;
      if(b != null) 
        return b.Value;
      else
        return false;//default value
    }
    set{this["HideWindowUI"] = new PdfBoolean(value);}
  }

  public bool FitWindow{
    get{
      // A missing FitWindow entry and an explicit false look the same through this getter.
      PdfBoolean b = this["FitWindow"] as PdfBoolean;
      if(b != null) 
        return b.Value;
      else
        return false;//default value
    }
    set{this["FitWindow"] = new PdfBoolean(value);}
  }

  public bool CenterWindow{
    get{
      PdfBoolean b = this["CenterWindow"] as PdfBoolean;
      if(b != null) 
        return b.Value;
      else
        return false;//default value
    }
    set{this["CenterWindow"] = new PdfBoolean(value);}
  }

  public bool DisplayDocTitle{
    get{
      PdfBoolean b = this["DisplayDocTitle"] as PdfBoolean;
      if(b != null) 
        return b.Value;
      else
        return false;//default value
    }
    set{this["DisplayDocTitle"] = new PdfBoolean(value);}
  }

  public PageMode NonFullScreenPageMode{
    get{
      PdfName name = this["NonFullScreenPageMode"] as PdfName;
      // Enum.Parse is case-sensitive and throws ArgumentException when the stored name matches no
      // PageMode member.
      if(name != null) 
        return (PageMode)Enum.Parse(typeof(PageMode),name.Name);
      else
        return PageMode.UseNone;//default value
    }
    // The member name is stored unchanged as the PDF name, so UseNone is stored as the name
    // UseNone.
    set{this["NonFullScreenPageMode"] = new PdfName(value.ToString());}
  }

  public TextDirection Direction{
    get{
      PdfName name = this["Direction"] as PdfName;
      if(name != null) 
        return (TextDirection)Enum.Parse(typeof(TextDirection),name.Name);
      else
        return TextDirection.L2R;//default value
    }
    set{this["Direction"] = new PdfName(value.ToString());}
  }

  public PageBoundary ViewArea{
    get{
      PdfName name = this["ViewArea"] as PdfName;
      // ViewArea, ViewClip, PrintArea and PrintClip all hold a PageBoundary name and fall back to
      // CropBox when absent.
      if(name != null) 
        return (PageBoundary)Enum.Parse(typeof(PageBoundary),name.Name);
      else
        return PageBoundary.CropBox;//default value
    }
    set{this["ViewArea"] = new PdfName(value.ToString());}
  }

  public PageBoundary ViewClip{
    get{
      PdfName name = this["ViewClip"] as PdfName;
      if(name != null) 
        return (PageBoundary)Enum.Parse(typeof(PageBoundary),name.Name);
      else
        return PageBoundary.CropBox;//default value
    }
    set{this["ViewClip"] = new PdfName(value.ToString());}
  }

  public PageBoundary PrintArea{
    get{
      PdfName name = this["PrintArea"] as PdfName;
      if(name != null) 
        return (PageBoundary)Enum.Parse(typeof(PageBoundary),name.Name);
      else
        return PageBoundary.CropBox;//default value
    }
    set{this["PrintArea"] = new PdfName(value.ToString());}
  }

  public PageBoundary PrintClip{
    get{
      PdfName name = this["PrintClip"] as PdfName;
      if(name != null) 
        return (PageBoundary)Enum.Parse(typeof(PageBoundary),name.Name);
      else
        return PageBoundary.CropBox;//default value
    }
    set{this["PrintClip"] = new PdfName(value.ToString());}
  }

  public PrintScaling PrintScaling{
    get{
      PdfName name = this["PrintScaling"] as PdfName;
      // A PrintScaling name that matches no member throws here, just as for the other name-valued
      // entries.
      if(name != null) 
        return (PrintScaling)Enum.Parse(typeof(PrintScaling),name.Name);
      else
        return PrintScaling.AppDefault;//default value
    }
    set{this["PrintScaling"] = new PdfName(value.ToString());}
  }
} // class ViewerPreferences
}// namespace
