/*
 * Models a Pages node whose Kids array holds pages and nested page trees, and keeps its Count
 * entry equal to the number of pages beneath it. Each add sets the child's Parent and then
 * recomputes Count through PageCount, which walks the Kids recursively. Only this node's Count is
 * refreshed, not any ancestor's.
 */
namespace RTE.Converters.Pdf {
using RTE.Converters.CodeLib;

//
// PdfPageTree
//
public class PdfPageTree : PdfPageBase{
	
	public PdfPageTree() : base("Pages"){
		Kids = new PdfArray();		
	}
	
	public PdfArray Kids{		
			get{ 
				return this["Kids"] as PdfArray;
			}
			set{
				this["Kids"] = value;			
			}
		}
			
	internal PdfInteger CountEntry{
		get{
			return this["Count"] as PdfInteger;
		}
		set{
			this["Count"] = value;
		}
	}
			
	public int PageCount{
		get{
			int count = 0;			
			// Kids of any other type are not counted.
			foreach(PdfObject kidObj in Kids.Items){
				if(kidObj is PdfPage){
					count ++;
				} else if(kidObj is PdfPageTree){
					count += ((PdfPageTree)kidObj).PageCount;
				}
			}			
			return count;
		}
	}
		
	public void AddPage(PdfPage page){
		page.Parent = this;
		Kids.Items.Add(page);
		UpdatePageCount();
	}
		
	public void AddPageTree(PdfPageTree treeNode){
		treeNode.Parent = this;
		Kids.Items.Add(treeNode);
		UpdatePageCount();
	}
	
	public void SetInheritedPageAttributes(){
	
	}
	
	public void ChangeToBalancedTree(){
		CountEntry = 
			new PdfInteger(this.PageCount);
	}
	
	public override void Output(PdfWriter writer){
		base.Output(writer);
	}
	
	public void UpdatePageCount(){
			CountEntry = 
			new PdfInteger(this.PageCount);
	}

}// class PdfPageTree
}// namespace
