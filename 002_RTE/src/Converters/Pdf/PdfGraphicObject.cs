/*
 * Collects content-stream operations in insertion order and writes them out one after another.
 * GraphicObject owns the ordered list. Path appends rectangle and path-painting operators to it,
 * and ClippingPath adds the clip operators. The caller must append these in the order the content
 * stream needs. BrezierCurve writes only its two optional control points and its end point,
 * separated by spaces.
 */
namespace RTE.Converters.Pdf {
using System.Collections;


//-----------------------------------------------------
//
// BrezierCurve
//
internal class BrezierCurve : PdfObject{
  public Point Start;
  public Point ControlStart;
  public Point ControlEnd;
  public Point End;

  public override void Output(PdfWriter writer){
    if(ControlStart != null){
      ControlStart.Output(writer);
      writer.Write(" ");
    }
    if(ControlEnd != null){
      ControlEnd.Output(writer);
      writer.Write(" ");
    }
    End.Output(writer);
  }
} // class BrezierCurve

//-------------------------------------------------------------
//
// GraphicObject
//
public class GraphicObject {

  private ArrayList Operations;

  public GraphicObject() {
    Operations = new ArrayList();
  }
  
  public virtual void Add(Operation operation){
    Operations.Add(operation);
  }

  /// <summary>
  /// Appends the other object's operations, not the object itself, so operations added to it
  /// afterwards do not appear here.
  /// </summary>
  public void Add(GraphicObject graphicObject){
    Operations.AddRange(graphicObject.Operations);
  }

  public void Output(PdfWriter writer){
    foreach(Operation op in Operations){
      op.Output(writer);
    }
  }  
}// class GraphicObject

//--------------------------------------------------------------------
//
// Path
//
internal class Path : GraphicObject {

  public Path() { }

  public void AddSubPath(SubPath subpath){
    Add(subpath);
  }

  public void AddRectangle(double x, double y, double width, double height){
    Add(new Operation("re", new Rectangle(x,y,width,height)));
  }

  // Path painting operation
  public void Stroke(){
    Add(new Operation("S"));
  }
  
  public void CloseAndStroke(){
    Add(new Operation("s"));
  }

  public void Fill(){
    Add(new Operation("f"));
  }

  public void FillStar(){
    Add(new Operation("f*"));
  }

  public void FillAndStroke(){
    Add(new Operation("B"));
  }

  public void FillStarAndStroke(){
    Add(new Operation("B*"));
  }
  public void CloseFillAndStroke(){
    Add(new Operation("b"));
  }
  public void CloseFillStarAndStroke(){
    Add(new Operation("b*"));
  }
  public void EndWithoutPainting(){
    Add(new Operation("n"));
  }
} // class Path

internal class ClippingPath : Path {
  /// <summary>
  /// W marks the current path for clipping with the nonzero rule; per PDF, the clip takes effect
  /// after the next path-painting operator, such as n from EndWithoutPainting.
  /// </summary>
  public void Intersect(){
    Add(new Operation("W"));
  }
  public void IntersectStar(){
    Add(new Operation("W*"));
  }
} // class Clipping Path
}// namespace
