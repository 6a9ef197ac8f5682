/*
 * Builds a document tree whose root box holds the content items and also the document-wide default
 * styles. The constructor creates the root's own style set through DefaultStyles and seeds it with
 * one default of each style kind. LengthRange is the width estimate that items return and that
 * containers combine.
 */
using System;

namespace RTE.Converters.LayoutSystem
{
    #region Document

    public class Document
    {
        public Box Root;
        public string Title;
        public Uri Uri;

        /// <summary>
        /// Root has no Parent, so every style lookup that climbs the container chain ends at Root's
        /// own StyleSet, which must exist before any item reads an inherited style.
        /// </summary>
        public Document()
        {
            Root = new Box();
            Root.Style = new BoxStyle();

            // DefaultStyles returns Root.OwnStyles, which creates the set on this first read; each
            // Set call stores one default style for later inheritance.
            DefaultStyles.Set(new ParagraphStyle());
            DefaultStyles.Set(new BoxStyle());
            DefaultStyles.Set(new ListStyle());
            DefaultStyles.Set(new TableStyle());
            DefaultStyles.Set(new PictureStyle());
        }

        public Document(string uri)
            : this()
        {
            // The Uri constructor throws on a string that is not an absolute URI.
            Uri = new Uri(uri);
        }

        public void Add(DocumentItem item)
        {
            Root.Add(item);
        }

        public StyleSet DefaultStyles
        {
            get
            {
                return Root.OwnStyles;
            }
        }
    }
    #endregion

    #region LengthRange

    /// <summary>
    /// Defines a range of length
    /// Min are required minimium length.
    /// Max can be stretch out be need.
    /// </summary>
    public struct LengthRange
    {
        public float Min;
        public float Max;
        public bool IsFixed;

        public LengthRange(float value)
        {
            Min = Max = value;
            IsFixed = true;
        }

        public LengthRange(float min, float max)
        {
            Min = min;
            Max = max;
            IsFixed = false;
        }

        /// <summary>
        /// The result stays fixed only when both operands are fixed. For example, fixed 10 plus (0,
        /// 5) gives the non-fixed range (10, 15).
        /// </summary>
        public static LengthRange operator +(LengthRange range1, LengthRange range2)
        {
            if (range1.IsFixed && range2.IsFixed)
            {
                return new LengthRange(range1.Min + range2.Min);
            }
            else
            {
                return new LengthRange(range1.Min + range2.Min, range1.Max + range2.Max);
            }
        }
    }
    #endregion
}
