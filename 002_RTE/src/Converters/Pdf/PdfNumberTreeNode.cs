/*
 * Builds a PDF number tree whose leaves keep integer-key/object pairs in Items and whose interior
 * nodes keep child nodes in kids. At Output a leaf sorts its pairs and writes them as Nums, [key
 * value key value ...]. An interior node instead sorts its children by lowest key and writes them
 * as Kids. Every node except the root also writes Limits, taken from GetLimits. That result is
 * cached until an Add clears LimitCalculated.
 */
namespace RTE.Converters.Pdf {
using System;
using System.Collections;
using RTE.Converters.CodeLib;

//------------------------------------------------------------------
//
// PdfNumberTreeNode
//
public class PdfNumberTreeNode : PdfDictionary{
	//---------------- properties -----------------
	public PdfArray Kids{	
		get{ 
			return this["Kids"] as PdfArray; 
		}
		set{
			this["Kids"] = value;			
		}
	}
	public PdfArray Nums{		
		get{ 
			return this["Nums"] as PdfArray;
		}
		set{ 
			this["Nums"] = value;
		}
	}
	public PdfArray Limits{		
		get{ 
			return this["Limits"] as PdfArray;
		}
		set{ 
			this["Limits"] = value;
		}
	}
		
	//------------- public methods ----------------
	public void Add(int key,PdfObject pdfobj){
		// Duplicate keys are not checked; both pairs are kept and both are written.
		Items.Add(new Pair(key,pdfobj));
		LimitCalculated = false;
	}
	
	public void Add(PdfNumberTreeNode node){
		// The child is registered with this node's Document before being linked, so this node
		// needs a Document when children are added.
		Document.AddPdfObject(node);
		kids.Add(node);
		LimitCalculated = false;
	}
	
	/// <summary>
	/// A leaf yields its lowest and highest key, and an empty leaf throws on Items[0]. An interior
	/// node gathers every child's list, so children with limits [0,4] and [5,9] give [0,4,5,9], and
	/// Output keeps the first and last entries, 0 and 9.
	/// </summary>
	public ArrayList GetLimits(){
		if(LimitCalculated) return limitkeys;
		   
		limitkeys = new ArrayList();
		if(kids.Count == 0){
			Items.Sort(new CompareItemByKey());
			limitkeys.Add( ((Pair)(Items[0])).Left );
			limitkeys.Add( ((Pair)(Items[Items.Count-1])).Left );
		} else {
			foreach(object o in kids){
				PdfNumberTreeNode node = (PdfNumberTreeNode)o;
				limitkeys.AddRange(node.GetLimits());				 
			}			
		} 
		limitkeys.Sort(new IntComparer());
		LimitCalculated = true;
		return limitkeys;
	}

	public override void Output(PdfWriter writer){
		if(kids.Count == 0){
			Items.Sort(new CompareItemByKey());
			PdfArray array = new PdfArray();
			foreach(object o in Items){
				Pair pair = (Pair)o;
				array.Add(new PdfInteger((int)pair.Left));
				array.Add((PdfObject)pair.Right);
			}
			Nums = array;
		} else {
			kids.Sort(new CompareKidByLimit());
			PdfArray array = new PdfArray();
			foreach(object o in kids){
				PdfNumberTreeNode node = (PdfNumberTreeNode)o;
				array.Add(node);
			}
			Kids = array;	
		}
		if(!IsRoot){
			ArrayList key = GetLimits();
			PdfArray limits = new PdfArray();
			limits.Add(new PdfInteger((int)key[0]));
			limits.Add(new PdfInteger((int)key[key.Count-1]));
			Limits = limits;
		}
  		
		base.Output(writer);
	}	
			
	//-------------------- inner class ---------------------
	internal class CompareItemByKey : IComparer {
		int IComparer.Compare(Object x, Object y) {
			Pair pair1 = (Pair)x;
			Pair pair2 = (Pair)y;		
			return ((int)pair1.Left).CompareTo((int)pair2.Left);
		}
	}
	
	internal class CompareKidByLimit : IComparer {
		int IComparer.Compare(Object x, Object y) {
			PdfNumberTreeNode node1 = (PdfNumberTreeNode)x;
			PdfNumberTreeNode node2 = (PdfNumberTreeNode)y;
			
			return ((int)node1.GetLimits()[0]).CompareTo(
					((int)node2.GetLimits()[0]));
		}
	}	
	
	protected bool IsRoot=false;
  protected ArrayList Items = new ArrayList();
  protected ArrayList kids = new ArrayList();
  protected bool LimitCalculated = false;
  private ArrayList limitkeys ;
}// class PdfNumberTreeNode

//------------------------------------------------------------------
// PdfNumberTree :this is a subclass of PdfNumberTreeNode , and it is 
//                 the root node of the PdfNumberTree
public class PdfNumberTree : PdfNumberTreeNode{
	public PdfNumberTree(){
		IsRoot = true;
	}		
}

}// namespace
