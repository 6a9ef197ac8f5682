/*
 * Models a PDF cross-reference table as a list of sections, each a starting object number plus a
 * run of entries. For writing, the Add methods append to OriginalSection, which starts at object
 * 0. Initialize clears every section and seeds it with the free head entry, which the constructor
 * does not add. Output writes "xref", then each section's header and its fixed-width lines.
 * ReadEntriesFromStream goes the other way, decoding a cross-reference stream's binary rows into
 * new sections appended after existing ones.
 */
namespace RTE.Converters.Pdf {
using System;
using System.IO;
using System.Collections;

public class PdfXref
{
	public uint Offset = 0;
  public ArrayList Sections;
  /// <summary>
  /// Section starting at object 0 to which every Add method appends, so its nth entry stands for
  /// object n.
  /// </summary>
  private PdfXrefSection OriginalSection;
  public bool InStream = false;

  public PdfXref()
	{
    Sections = new ArrayList();
    OriginalSection = new PdfXrefSection(0);
    Sections.Add( OriginalSection );
	}

  internal void AddXrefEntry(uint offset){
    PdfXrefEntry entry = new PdfXrefEntryNoraml(offset,0);
    OriginalSection.Entries.Add(entry);
  }
	
	internal void AddXrefFreeEntry(uint offset){
		PdfXrefEntry entry = new PdfXrefEntryFree(offset,(ushort) 0);
		OriginalSection.Entries.Add(entry);
	}
	
	internal void AddXrefFreeEntry(uint nextObjNum, ushort generation){
		PdfXrefEntry entry = new PdfXrefEntryFree(nextObjNum,generation);
		OriginalSection.Entries.Add(entry);
	}
	
	public void Initialize(){
		foreach(object o in Sections){
			PdfXrefSection section = (PdfXrefSection) o;
			section.Entries.Clear();
		}		
		Sections.Clear();
		
		// The shared static FirstEntry is added by reference as entry 0.
		OriginalSection.Entries.Add(PdfXrefEntryFree.FirstEntry);
		Sections.Add(OriginalSection);
	}

  /// <summary>
  /// Flattens all sections into a new list in section order; once several sections exist, positions
  /// in it are no longer object numbers.
  /// </summary>
  public IEnumerable Entries{
    get{
      ArrayList entries = new ArrayList();
      foreach(object o in Sections){
        PdfXrefSection section = (PdfXrefSection) o;
        
        foreach(object ob in section.Entries){
          PdfXrefEntry entry = (PdfXrefEntry) ob;
          entries.Add(entry);
        }
      }
      return entries;
    }
  }
  
  public int EntryCount{
  	get{
  		int count = 0;  		
  		foreach(object o in Sections){
        PdfXrefSection section = (PdfXrefSection) o;        
        count +=section.Entries.Count;
      }
      return count;
  	}
  }

  public void Output(PdfWriter writer){
    writer.WriteLine("xref");

    foreach(object o in Sections){
      PdfXrefSection section = (PdfXrefSection) o;
      
      section.Output(writer);
    }
  }
  
  /// <summary>
  /// Each row is as long as the three W widths summed. For every Index pair it reads up to count
  /// rows and turns each into a free, in-use or compressed entry by its type field.
  /// </summary>
  public void ReadEntriesFromStream(PdfXRefStream xrefstream){
    PdfArray index = xrefstream.Index;
    if(index == null){
      // With no Index, one subsection covers objects 0 to Size-1, as PDF specifies.
      index = new PdfArray();
      index.Add(new PdfInteger(0));
      index.Add(new PdfInteger(xrefstream.Size));
    }
    
    if(xrefstream.FieldWidths == null || xrefstream.FieldWidths.Length < 3){
      throw new Exception("Invalid field widths in xref stream.");
    }
    int b1 = ((PdfInteger)xrefstream.FieldWidths[0]).Value;
    int b2 = ((PdfInteger)xrefstream.FieldWidths[1]).Value;
    int b3 = ((PdfInteger)xrefstream.FieldWidths[2]).Value;
    // Summed as long so large widths cannot overflow int; a total of zero is rejected since rows
    // would be empty. W = [1 2 1] gives 4-byte rows.
    long totalWidth = (long)b1 + b2 + b3;
    if(b1 < 0 || b2 < 0 || b3 < 0 || totalWidth == 0 || totalWidth > int.MaxValue){
      throw new Exception("Invalid field widths in xref stream.");
    }
    int entryBytes = (int)totalWidth;
    Stream content = xrefstream.Content;
    content.Position = 0;
    BinaryReader reader = new BinaryReader(content);
    
    // Index holds start/count pairs; an odd trailing element is dropped by the integer division.
    for(int i=0;i<index.Length/2;i++){
      int startObj = ((PdfInteger)index[i*2]).Value;
      int count = ((PdfInteger)index[i*2+1]).Value;
      if(startObj < 0){
        throw new Exception("Invalid index in xref stream.");
      }
      PdfXrefSection section = new PdfXrefSection((uint)startObj);
      
      for(int j=0;j<count;j++){
      	
        // Short data ends this subsection early; later subsections then end up empty, since no
        // bytes remain.
        if(content.Length - content.Position < entryBytes){
          break;
        }
        byte[] bytes = reader.ReadBytes(entryBytes);
        if(bytes.Length < entryBytes){
          break;
        }
  
        // A zero first width means every row is type 1, the PDF default.
        int type = 1;
        if(b1>0){
          // With W = [1 2 1], the row 01 00 0F 00 gives type 1, offset 15 and generation 0.
          type = (int)ReadBigEndianInterger(bytes,0,b1);
        }

        PdfXrefEntry entry;
        switch(type){
          case 0:
            entry = ReadFreeEntry(b1,b2,b3,bytes);            
            break;
          case 1:
            entry = ReadNormalEntry(b1,b2,b3,bytes);
            break;
          case 2:
            entry = ReadCompressedEntry(b1,b2,b3,bytes);
            break;
          default:
            entry = new PdfXrefEntryFree();
            break;
        }
        
        section.Entries.Add(entry);
      }
      Sections.Add(section);
    } // until run all sections
  }
    
  /// <summary>
  /// The second field is the object stream that holds the object, the third its index in that
  /// stream.
  /// </summary>
  private PdfXrefEntryCompressed ReadCompressedEntry(int bytesFirst,int bytesSecond,int bytesThird,byte[] bytes){
    PdfXrefEntryCompressed entry = new PdfXrefEntryCompressed();
    entry.ContainerObjectNumber 
        = ReadBigEndianInterger(bytes,bytesFirst,bytesSecond);
    entry.Index 
        = (ushort)ReadBigEndianInterger(bytes,bytesFirst+bytesSecond,bytesThird);
    return entry;
  }
  
  private PdfXrefEntryNoraml ReadNormalEntry(int bytesFirst,int bytesSecond,int bytesThird,byte[] bytes){
    PdfXrefEntryNoraml entry = new PdfXrefEntryNoraml(0,0);
    entry.Offset 
        = ReadBigEndianInterger(bytes,bytesFirst,bytesSecond);//not supported for >4Gb docs
    if(bytesThird>0){
      entry.Generation 
        = (ushort)ReadBigEndianInterger(bytes,bytesFirst+bytesSecond,bytesThird);
    }
    return entry;
  }
  
  private PdfXrefEntryFree ReadFreeEntry(int bytesFirst,int bytesSecond,int bytesThird,byte[] bytes){
    PdfXrefEntryFree entry = new PdfXrefEntryFree();
    entry.NextObjectNumber 
        = ReadBigEndianInterger(bytes,bytesFirst,bytesSecond);
    entry.Generation 
        = (ushort) ReadBigEndianInterger(bytes,bytesFirst+bytesSecond,bytesThird);
    return entry;

  }

  /// <summary>
  /// Shifts each byte in from the right, so [0x01, 0x02] gives 258 and a width of zero gives 0.
  /// Past four bytes, the earlier ones are shifted out of the 32-bit result.
  /// </summary>
  private uint ReadBigEndianInterger(byte[] bytes, int startIndex, int numBytes){
    uint res = 0;
    for(int i = 0;i<numBytes;i++){
      res = (res<<8) + bytes[startIndex+i];
    }
    return res;
  }
}// class PdfXref
          
  //------------------  PdfXrefEntry ------------ 
  internal abstract class PdfXrefEntry{
    /// <summary>
    /// Each table line must be 20 bytes with a two-byte end. A one-character newline becomes a
    /// space plus that newline, a two-character one is used as is, and anything else becomes CR LF.
    /// </summary>
    public static string EOLMarker;
    public uint ObjectNumber;

		static PdfXrefEntry(){
			string eol = Environment.NewLine;
			switch(eol.Length){
				case 1:
					EOLMarker = " " + eol ;
					break;
				case 2:
					EOLMarker = eol;
					break;
				default:
					EOLMarker = "\r\n";
					break;
			}
		}

   abstract public uint FirstComponent{ get; } 
   abstract public ushort SecondComponent{ get; }
   abstract public char TypeChar{ get; }
   /// <summary>
   /// Writes 10 digits, space, 5 digits, space, the type letter and the two-byte end, 20 bytes in
   /// all; offset 1234 with generation 0 gives "0000001234 00000 n".
   /// </summary>
   public void Output(PdfWriter writer){
      writer.Write(this.FirstComponent.ToString("D10"));
      writer.Write(" ");
      writer.Write(this.SecondComponent.ToString("D5"));
      writer.Write(" ");
      writer.Write(TypeChar);
      writer.Write(EOLMarker);
    }
   
  }

  //------------------  PdfXrefEntryCompressed ------------
  internal class PdfXrefEntryCompressed : PdfXrefEntry{
    public uint ContainerObjectNumber;
    public ushort Index;
    override public uint FirstComponent{ get{ return ContainerObjectNumber; } }
    override public ushort SecondComponent{ get{ return Index; } }
    override public char TypeChar{
    	get{ throw new Exception("The method or operation is not implemented."); }
    }
  } // class PdfXrefEntryCompressed

  //------------------  PdfXrefEntryFree ------------
  internal class PdfXrefEntryFree : PdfXrefEntry{
    public uint NextObjectNumber;
    public ushort Generation;
		public PdfXrefEntryFree(){}
    public PdfXrefEntryFree(uint nextObjectNumber,ushort generation){
      NextObjectNumber = nextObjectNumber;
      Generation = generation;
    }
    override public uint FirstComponent{ get{ return NextObjectNumber; } }
    override public ushort SecondComponent{ get{ return Generation; } }
    override public char TypeChar{ get{ return 'f';} }
    
		/// <summary>
		/// Object 0 with generation 65535, the head of the free list that a PDF table starts with.
		/// </summary>
		public static PdfXrefEntryFree FirstEntry = new PdfXrefEntryFree(
			0,(ushort) 65535);
  } // class PdfXrefEntryFree

  //------------------  PdfXrefEntryNoraml ------------
  internal class PdfXrefEntryNoraml : PdfXrefEntry{
    public uint Offset;
    public ushort Generation;
    public PdfXrefEntryNoraml(uint offset,ushort generation) {
			Offset = offset; 
			Generation = generation;   
			}
    override public uint FirstComponent{ get{ return Offset; } }
    override public ushort SecondComponent{ get{ return Generation; } }
    override public char TypeChar{ get{ return 'n';} }
  } // class PdfXrefEntryNoraml

  internal class PdfXrefSection{
    public ArrayList Entries;
    public uint StartNumber;
    public PdfXrefSection(uint startObjectNumber)
    {
      Entries = new ArrayList();
      StartNumber = startObjectNumber;
    }

    public void Output(PdfWriter writer){
			// Subsection header, for example "0 6" for six entries from object 0.
			writer.WriteLine(StartNumber + " " + Entries.Count);
			foreach(object o in Entries){
				PdfXrefEntry entry = (PdfXrefEntry) o;
  
				entry.Output(writer);
			}
		}
		
		/// <summary>
		/// An id is in range when StartNumber &lt;= id &lt; StartNumber + Entries.Count, e.g. 10 to
		/// 14 for five entries from 10. The generation must then match, and compressed entries
		/// match only generation 0.
		/// </summary>
		public bool Contains(uint id, ushort gen){
			if(id < StartNumber || id >= StartNumber + Entries.Count ) 
				return false;
			
			PdfXrefEntry entry = GetXrefEntry(id);
			if(entry is PdfXrefEntryNoraml || entry is PdfXrefEntryFree){
				return entry.SecondComponent == gen;
			} else if(entry is PdfXrefEntryCompressed){
				return (gen==0);
			}
			
			return false;
		}

		public PdfXrefEntry GetXrefEntry(uint id){
			return (PdfXrefEntry) Entries[(int)(id - StartNumber)];
		}
  } // class PdfXrefSection
}// namespace
