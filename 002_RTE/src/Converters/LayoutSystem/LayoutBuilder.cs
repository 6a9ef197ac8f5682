/*
 * Runs a whole layout. The page style's content area becomes the root LayoutArea, the root
 * document item is prepared with this builder and laid out with a starting margin of zero, and the
 * flattened page items go into a new Layout. The one-argument BuildLayout only creates the picture
 * loader and runs preparation.
 */
using System;
using System.Drawing;

namespace RTE.Converters.LayoutSystem
{
	public class LayoutBuilder
	{
        Layout layout;

        RectangleF contentArea;
        PageStyle pageStyle;
        LayoutArea area;

        internal PictureLoader picLoader;
        public bool IgnorePageBreak;

        public void BuildLayout(Document document)
        {
            this.picLoader = new PictureLoader(document.Uri);
            document.Root.PrepairLayout(this);
        }

        public Layout BuildLayout(Document document, PageStyle pageStyle)
        {
            this.pageStyle = pageStyle;
            this.contentArea = pageStyle.GetContentArea();

            this.area = new LayoutArea(this.contentArea.Left, this.contentArea.Right, this.contentArea.Height);
            // A single-page style or the builder's own flag turns off page breaks for the whole
            // tree.
            this.area.IgnorePageBreak = (pageStyle.IsSinglePage || IgnorePageBreak);
            this.picLoader = new PictureLoader(document.Uri);

            document.Root.PrepairLayout(this);

            float margin = 0;
            this.area.Layout((DocumentItem)document.Root, ref margin);

            layout = new Layout(this.pageStyle);
            this.layout.Add(this.area.Flat(0, 0));

            return layout;
        }
    }
}
