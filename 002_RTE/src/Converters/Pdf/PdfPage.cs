/*
 * Represents a single page: typed access to its dictionary entries, plus helpers that draw text
 * and build watermarks. Content and Contents share the Contents key, so a page holds either a
 * single content stream or an array of streams. The drawing helpers write to Content and so depend
 * on the single-stream form. CreateWatermark registers its opacity state and font with the owning
 * document before adding them to the form's resources.
 */
namespace RTE.Converters.Pdf {
    using System;
    using System.Text;
    using System.Drawing;

    public class PdfPage : PdfPageBase {
        public PdfPage() : base("Page") { }

        public DateTime LastModified {
            get {
                PdfDateTime modified = this["LastModified"] as PdfDateTime;
                if(modified != null)
                    return modified.Value;
                else
                    return DateTime.MinValue;
            }
            set {
                this["LastModified"] = new PdfDateTime(value);
            }
        }

        /// <summary>
        /// Returns null whenever the Contents key holds an array or nothing.
        /// </summary>
        public PdfContentStream Content {
            get { return this["Contents"] as PdfContentStream; }
            set { this["Contents"] = value; }
        }

        /// <summary>
        /// Any non-array value under Contents, including a single content stream, is replaced by a
        /// new empty array on read. Reading this property after drawing therefore discards the
        /// stream that Content returned.
        /// </summary>
        public PdfArray Contents {
            get {
                PdfArray contents = this["Contents"] as PdfArray;
                if(contents == null) {
                    contents = new PdfArray();
                    this["Contents"] = contents;
                }
                return contents;
            }
            set {
                this["Contents"] = value;
            }
        }

        public PdfRectangle BleedBox {
            get { return this["BleedBox"] as PdfRectangle; }
            set { this["BleedBox"] = value; }
        }

        public PdfRectangle TrimBox {
            get { return this["TrimBox"] as PdfRectangle; }
            set { this["TrimBox"] = value; }
        }

        public PdfRectangle ArtBox {
            get { return this["ArtBox"] as PdfRectangle; }
            set { this["ArtBox"] = value; }
        }

        /// <summary>
        /// Created empty and stored on first read, so callers can append annotations directly.
        /// </summary>
        public PdfArray Annots {
            get {
                PdfArray annots = this["Annots"] as PdfArray;
                if(annots == null) {
                    annots = new PdfArray();
                    this["Annots"] = annots;
                }
                return annots;
            }
            set {
                this["Annots"] = value;
            }
        }

        /// <summary>
        /// Backed by the PZ key. An absent or non-real entry reads as 0, not 1.
        /// </summary>
        public double ZoomFactor {
            get {
                PdfReal zoom = this["PZ"] as PdfReal;
                if(zoom != null)
                    return zoom.Value;
                else
                    return 0d;
            }
            set {
                this["PZ"] = new PdfReal(value);
            }
        }

        public double UserUnit {
            get {
                PdfReal unit = this["UserUnit"] as PdfReal;
                if(unit != null)
                    return unit.Value;
                else
                    return 0d;
            }
            set {
                this["UserUnit"] = new PdfReal(value);
            } //postscript units; PDF 1.6
        }

        /// <summary>
        /// The watermark is made hidden on screen and visible when printed, and then added to this
        /// page.
        /// </summary>
        public void AddWatermark(FormXObject content) {
            WaterMark wm = new WaterMark(content);
            wm.View = false;
            wm.Print = true;

            wm.AddToPage(this, false);
        }

        /// <summary>
        /// Builds a form XObject whose bounding box is the page's MediaBox, then places the text in
        /// it with a translation, an optional rotation, an optional opacity, and a colour and font.
        /// The form is returned and not attached to the page; AddWatermark can attach it.
        /// </summary>
        public FormXObject CreateWatermark(string text, Encoding encoding,
            PdfFont font, int fontsize, Color color, bool stroke, double xpos, double ypos, double rotation, double opacity) {
            PdfDocument pdfdoc = Document;

            FormXObject fxObject = new FormXObject();
            fxObject.BoundingBox = MediaBox;
            // The translation is applied first. The rotation is applied only for a positive angle,
            // so zero or a negative value leaves the text unrotated.
            fxObject.Content.GraphicsState.CTM = TMatrix.Translation(xpos, ypos);
            if(rotation > 0)
                fxObject.Content.GraphicsState.CTM = TMatrix.Rotation(rotation);

            // An extended graphics state is made only when opacity is below 1.0. It is registered
            // with the document, added to the form's resources and set as the active state, in
            // that order.
            if(opacity < 1.0d) {
                ExtGraphicsState extg = new ExtGraphicsState();
                extg.SetOpacity(opacity, stroke);
                pdfdoc.AddExtGraphicsState(extg);
                fxObject.Resources.AddExtGraphicsState(extg);
                fxObject.Content.GraphicsState.ExtGState = extg;
            }

            // The font is registered with the document only when it has no resource key there, so
            // reusing a font does not add it twice.
            if(!font.HasResourceKey(pdfdoc)) {
                pdfdoc.AddFontResource(font); // save fonts locally
            }
            // add font as resource to page or form xobject
            fxObject.Resources.AddFont(font);

            PdfText txt = new PdfText(encoding);
            txt.Begin();
            // Colour is set only for a colour other than black, so black text relies on the
            // default colour. The stroke flag chooses between stroke and fill colour.
            if(color != Color.Black)
                txt.SetColor(PdfColor.From(color), stroke);

            // For Chinese fonts, the CMap is chosen from the code page of the supplied encoding.
            // Any code page not listed falls back to UniGB_UCS2_H.
            if(font is ChineseFont) {
                ChineseFont cfont = font as ChineseFont;
                switch(encoding.CodePage) {
                    case 936:
                    case 20127:
                        cfont.Encoding = CMap.ChineseSimplified.GB_EUC_H;
                        break;
                    case 54936:
                        cfont.Encoding = CMap.ChineseSimplified.GBK_EUC_H;
                        break;
                    case 1200:
                        cfont.Encoding = CMap.ChineseSimplified.UniGB_UCS2_H;
                        break;
                    case 1201:
                        cfont.Encoding = CMap.ChineseSimplified.UniGB_UTF16_H;
                        break;
                    default:
                        cfont.Encoding = CMap.ChineseSimplified.UniGB_UCS2_H;
                        break;
                }
            }

            txt.TextState.Font = new TextFont(font, fontsize);
            // The same stroke flag that chose the colour target also chooses stroke or fill
            // rendering here.
            txt.TextState.RenderMode = stroke ? RenderMode.Stroke : RenderMode.Fill;
            txt.ShowText(text);
            txt.End();

            fxObject.Content.Add(txt);

            return fxObject;
        }

        /// <summary>
        /// Passes 100 as the horizontal scaling, which the other overload treats as no scaling.
        /// </summary>
        public void DrawText(string text, double x, double y, PdfFont font, int size, RenderMode mode) {
            DrawText(text, x, y, font, size, 100d, mode);
        }

        public void DrawText(string text, double x, double y, PdfFont font, int size, double scaling, RenderMode mode) {
            // The push and pop around the translation keep it from affecting content that is added
            // to the page later.
            Content.GraphicsState.Push();
            Content.GraphicsState.CTM = TMatrix.Translation(x, y);

            PdfText txt = new PdfText();
            txt.Begin();
            txt.TextState.Font = new TextFont(font, size);
            txt.TextState.RenderMode = mode;
            // Horizontal scaling is written only when it differs from 100. For example, 80 narrows
            // the glyphs, and 100 writes nothing.
            if(scaling != 100d)
                txt.TextState.HorizontalScaling = scaling;
            txt.ShowText(text);
            txt.End();

            Content.Add(txt);
            Content.GraphicsState.Pop();
        }

        /// <summary>
        /// Draws each string on its own line, starting at (x, y), with lineheight as the distance
        /// between lines.
        /// </summary>
        public void DrawText(string[] lines, double x, double y, PdfFont font, int size, int lineheight, RenderMode mode) {
            Content.GraphicsState.Push();
            Content.GraphicsState.CTM = TMatrix.Translation(x, y);

            PdfText txt = new PdfText();
            txt.Begin();
            txt.TextState.Font = new TextFont(font, size);
            txt.TextState.RenderMode = mode;
            txt.TextState.LineHeight = lineheight;
            // StartNewLine runs after every line, including the last one. Passing an empty array
            // produces a text block with no text in it.
            foreach(string line in lines) {
                txt.ShowText(line);
                txt.StartNewLine();
            }
            txt.End();

            Content.Add(txt);
            Content.GraphicsState.Pop();
        }
    }
}
