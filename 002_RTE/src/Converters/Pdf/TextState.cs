/*
 * Emits text-state operators such as Tc, Tw, TL, Tz, Ts, Tf and Tr from write-only properties.
 * When bound to a PdfText, each operation goes into that text object's list; when unbound, the
 * operations collect on this object.
 */
using System.Web;

namespace RTE.Converters.Pdf
{
    class TextState : GraphicObject
    {
        private PdfText TextOjbect;

        public TextState()
        {
        }

        public TextState(PdfText textOjbect)
        {
            this.TextOjbect = textOjbect;
        }

        /// <summary>
        /// Every property set appends a new operation immediately. Setting a property twice
        /// therefore emits two operators, and no value is kept for reading back.
        /// </summary>
        public override void Add(Operation operation)
        {
            if (TextOjbect == null)
                base.Add(operation);
            else
                TextOjbect.Add(operation);
        }

        #region TextState members
        public double CharacterSpacing
        {
            set { Add(new Operation("Tc", value)); }
        }
        public double WordSpacing
        {
            set { Add(new Operation("Tw", value)); }
        }
        public double LineHeight
        {
            set { Add(new Operation("TL", value)); }
        }
        public double HorizontalScaling
        {
            set { Add(new Operation("Tz", value)); }
        }
        public double VerticalDisplacement
        {
            set { Add(new Operation("Ts", value)); }
        }
        public TextFont Font
        {
            set { Add(new Operation("Tf", value)); }
        }
        public RenderMode RenderMode
        {
            set { Add(new Operation("Tr", value.Value)); }
        }
        #endregion
    }
}
