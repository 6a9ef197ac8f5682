/*
 * Defines the inline content of a paragraph (plain and rich text, pictures, line breaks), a page
 * break marker, and the Paragraph that collects inline items. Styles resolve lazily: each item
 * uses its own style if one is set, and otherwise asks its parent container's style set. Reading
 * OwnStyle creates a private style on first access. When rich text is added to a paragraph, it is
 * flattened into a list of RichText runs, each carrying a fully merged style, so nested attribute
 * tables are resolved once at insertion. PrepairLayout passes down to the children, and Picture
 * uses it to load its image and settle its size before widths are measured.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;

namespace RTE.Converters.LayoutSystem
{
    #region ParagraphItem

    /// <summary>
    /// Description for a text paragraph item
    /// </summary>
    internal abstract class ParagraphItem : DocumentItem
    {
        /// <summary>
        /// Null means inherit from the parent paragraph style.
        /// </summary>
        private ItemStyle style;

        public ItemStyle OwnStyle
        {
            get
            {
                // After this first read, ItemStyle stops inheriting. It returns this new, empty
                // style, so reading OwnStyle changes what ItemStyle reports.
                return style == null ? style = new ItemStyle() : style;
            }
            set
            {
                style = value;
            }
        }

        public override ItemStyle ItemStyle
        {
            get
            {
                // Parent must be set first, because the fallback walks through the parent
                // container's style set.
                return style == null ? Parent.Styles.ParagraphStyle : style;
            }
        }
    }

    #endregion

    #region LineBreak

    /// <summary>
    /// A zero-width fixed item. Being a ParagraphItem, it is grouped into the surrounding paragraph
    /// by Box.Add.
    /// </summary>
    internal class LineBreak : ParagraphItem
    {
        public override LengthRange GetWidth()
        {
            return new LengthRange(0);
        }
    }

    #endregion

    #region PageBreak

    internal class PageBreak : DocumentItem
    {

        public override LengthRange GetWidth()
        {
            return new LengthRange(0);
        }

        /// <summary>
        /// This is null, so callers such as Box.Add check ItemStyle for null before reading
        /// page-break flags.
        /// </summary>
        public override ItemStyle ItemStyle
        {
            get
            {
                return null;
            }
        }
    }

    #endregion

    #region Paragraph
    /// <summary>
    /// Basic Text event container
    /// 
    /// </summary>
    internal class Paragraph : ItemContainer
    {
        /// <summary>
        /// Holds ParagraphItems only; rich text is stored here as its flattened runs, not as the
        /// original object.
        /// </summary>
        public ArrayList Items = new ArrayList();
        private ParagraphStyle style;
        private string _tag;

        /// <summary>
        /// This overload is chosen only when the argument is statically typed as ParagraphItem.
        /// Unlike the overload below, it does not flatten rich text.
        /// </summary>
        public void Add(ParagraphItem item)
        {
            item.Parent = this;
            Items.Add(item);
        }

        /// <summary>
        /// Items that are not ParagraphItems are dropped silently. RichText is flattened against
        /// this paragraph's style, and each flattened run has its own merged style, so its
        /// ItemStyle does not need a Parent.
        /// </summary>
        public void Add(DocumentItem item)
        {
            if (item is ParagraphItem)
            {
                item.Parent = this;
                if (item is RichText)
                {
                    foreach (RichText flatItem in (item as RichText).Flat(this.ItemStyle))
                    {
                        // A link on the source text is copied onto every run, and the run's font
                        // colour is forced to blue in its own style.
                        RichText r = item as RichText;
                        if (r.LinkSource != null)
                        {
                            flatItem.LinkSource = r.LinkSource;
                            flatItem.LinkTarget = r.LinkTarget;
                            flatItem.OwnStyle.FontColor = Color.Blue;
                        }
                        Items.Add(flatItem);
                    }
                }
                else
                {
                    Items.Add(item as ParagraphItem);
                }
            }
        }

        public override void PrepairLayout(LayoutBuilder builder)
        {
            foreach (DocumentItem item in Items)
            {
                item.PrepairLayout(builder);
            }
        }

        /// <summary>
        /// Inline items sit side by side, so their ranges are summed. For example, a 40-wide
        /// picture plus "abc" gives (40, 43), which is not fixed.
        /// </summary>
        public override LengthRange GetWidth()
        {
            LengthRange range = new LengthRange(0);
            foreach (DocumentItem item in Items)
            {
                range += item.GetWidth();
            }
            return range;
        }

        public ParagraphStyle Style
        {
            get
            {
                return style == null ? Parent.Styles.ParagraphStyle : style;
            }
            set
            {
                style = value;
            }
        }

        public ParagraphStyle OwnStyle
        {
            get
            {
                // Creates an empty ParagraphStyle without copying the inherited values.
                // Box.PrepairLayout copies text style into it when it flushes a trailing
                // paragraph.
                return style == null ? style = new ParagraphStyle() : style;
            }
        }

        public override ItemStyle ItemStyle
        {
            get
            {
                return Style;
            }
        }

        public string Tag
        {
            get
            {
                return _tag;
            }
            set
            {
                _tag = value;
            }
        }

    }
    #endregion

    #region Picture
    /// <summary>
    /// Description of an inlined picture object.
    /// </summary>
    internal class Picture : ParagraphItem
    {
        /// <summary>
        /// A negative Width or Height means derive it from the image in PrepairLayout.
        /// </summary>
        public int Width;
        public int Height;
        public string Path;
        public System.Drawing.Image Data;
        private PictureStyle style;

        public override LengthRange GetWidth()
        {
            return new LengthRange(Width);
        }

        public override void PrepairLayout(LayoutBuilder builder)
        {
            // The image is loaded only once; a later call keeps the existing Data.
            if (Data == null)
            {
                if (Path != null && Path != "")
                    Data = builder.picLoader.Load(Path);
                else // If no path to data then load blank image so doc will still load
                    Data = new Bitmap(1, 1); //Picture is blank
            }
            if (Width < 0)
            {
                // A negative Width takes the image's pixel width.
                Width = Data.Width;
            }
            if (Height < 0)
            {
                // Scales the height to keep the aspect ratio, multiplying before the integer
                // division. For example, a 200x100 image with Width 50 gives 100*50/200 = 25.
                Height = Data.Height * (int)Width / Data.Width;
            }
        }
        public PictureStyle Style
        {
            get
            {
                // Falls back to the PictureStyle of the parent's style set.
                return style == null ? Parent.Styles.PictureStyle : style;
            }
            set
            {
                style = value;
            }
        }
        public PictureStyle OwnStyle
        {
            get
            {
                return style == null ? style = new PictureStyle() : style;
            }
        }

        public override ItemStyle ItemStyle
        {
            get
            {
                return Style;
            }
        }
    }
    #endregion

    #region PlainText
    /// <summary>
    /// Description of the text object,
    /// PlainText object contain text with out style
    /// </summary>
    internal class PlainText : ParagraphItem
    {
        public String Chars;

        public PlainText()
        {
        }

        public PlainText(string text)
        {
            Chars = text;
        }

        /// <summary>
        /// Replaces Chars with the other PlainText's text instead of appending it; other item types
        /// are ignored.
        /// </summary>
        public void Add(DocumentItem item)
        {
            if (item is PlainText) Chars = (item as PlainText).Chars;
        }

        public override LengthRange GetWidth()
        {
            // The range runs from 0 to the character count, which is a count of characters, not a
            // measured width. Null Chars throws here.
            return new LengthRange(0, Chars.Length);
        }
    }
    #endregion

    #region RichText
    /// <summary>
    /// RichText consists of text and a style that defines
    /// what features and text has.
    /// </summary>
    internal class RichText : ParagraphItem
    {
        public String Chars;
        /// <summary>
        /// Keys read by MergeStyle are name, size, color and shift (values), plus bold, italic,
        /// underline and strike (flags).
        /// </summary>
        public Hashtable Attributes = new Hashtable();
        public ArrayList EmbededItems = new ArrayList();

        public RichText() { }

        public RichText(string text)
        {
            Chars = text;
        }

        public RichText(string text, ItemStyle style)
        {
            Chars = text;
            // The given style object is stored as is, so runs built from the same style share one
            // instance.
            OwnStyle = style;
        }

        /// <summary>
        /// Only ParagraphItems are kept; anything else is ignored.
        /// </summary>
        public void Add(DocumentItem item)
        {
            if (item is ParagraphItem)
            {
                EmbededItems.Add(item as ParagraphItem);
            }
        }

        public override LengthRange GetWidth()
        {
            return new LengthRange(0, Chars.Length);
        }

        /// <summary>
        /// Own Chars become a run only when there are no embedded items. Embedded PlainText becomes
        /// runs with this level's merged style, and nested RichText recurses with that style as its
        /// base, so attributes accumulate. For example, an outer bold item holding an italic "x"
        /// yields one bold-italic run "x". Embedded pictures or line breaks produce no output.
        /// </summary>
        internal IEnumerable Flat(ItemStyle baseStyle)
        {
            ItemStyle style = MergeStyle(baseStyle, Attributes);
            ArrayList ret = new ArrayList();
            if (EmbededItems.Count == 0 && Chars != null && Chars != "")
            {
                ret.Add(new RichText(Chars, style));
            }
            foreach (ParagraphItem item in EmbededItems)
            {
                if (item is PlainText)
                {
                    ret.Add(new RichText((item as PlainText).Chars, style));
                }
                else if (item is RichText)
                {
                    foreach (RichText plainItem in (item as RichText).Flat(style))
                    {
                        ret.Add(plainItem);
                    }
                }
            }

            return ret;
        }

        /// <summary>
        /// Value keys replace the base value. Flag keys only add a flag, and only the presence of
        /// the key counts, so a "bold" entry of false still sets Bold and no entry can clear an
        /// inherited flag. Properties other than these five keep the defaults of a new ItemStyle.
        /// </summary>
        public static ItemStyle MergeStyle(ItemStyle baseStyle, Hashtable attributes)
        {
            ItemStyle style = new ItemStyle();
            style.FontFamily = attributes.ContainsKey("name") ? (string)attributes["name"] : baseStyle.FontFamily;
            // The unboxing casts need exactly a boxed float or Color; a boxed double or int throws
            // InvalidCastException.
            style.FontSize = attributes.ContainsKey("size") ? (float)attributes["size"] : baseStyle.FontSize;
            style.FontColor = attributes.ContainsKey("color") ? (Color)attributes["color"] : baseStyle.FontColor;
            style.VerticalShift = attributes.ContainsKey("shift") ? (float)attributes["shift"] : baseStyle.VerticalShift;

            FontStyle fontStyle = baseStyle.FontStyle;
            if (attributes.ContainsKey("bold")) fontStyle |= FontStyle.Bold;
            if (attributes.ContainsKey("italic")) fontStyle |= FontStyle.Italic;
            if (attributes.ContainsKey("underline")) fontStyle |= FontStyle.Underline;
            if (attributes.ContainsKey("strike")) fontStyle |= FontStyle.Strikeout;

            style.FontStyle = fontStyle;

            return style;
        }
    }
    #endregion
}
