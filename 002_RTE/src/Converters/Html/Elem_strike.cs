/*
 * Maps a strike node to a RichText item marked with a strike attribute and a strikeout font style,
 * after converting its child XML nodes into elements when it is constructed.
 */
using System.Collections;
using System.Drawing;

using RTE.Converters.LayoutSystem;
using System.Xml;


namespace RTE.Converters.Html {
	internal class Elem_strike : HtmlElement {

		public Elem_strike(XmlNode node) : base(node) {
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode childNode in node.ChildNodes) {
				ChildNodes.Add(CreateFromXmlNode(childNode));
			}
		}

		public Elem_strike() : base() {
			this.Tag = "strike";
			this.OutputFormat = OutputFormat.Inline;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container) {
			RichText richText = new RichText();
			richText.Parent = container;
			richText.Attributes["strike"] = true;

			SetItemStyle(richText.OwnStyle, StyleNameValues);

			// Doing the OR after SetItemStyle adds Strikeout to whatever FontStyle the parsed
			// style gave, instead of replacing it.
			richText.OwnStyle.FontStyle |= FontStyle.Strikeout;
			foreach (HtmlElement childElem in ChildNodes) {
				richText.Add(childElem.CreateDocumentItem(container));
			}

			return richText;
		}

		public override Hashtable CreateAttributes() {
			Hashtable attributes = base.CreateAttributes();

			return attributes;
		}
	}
}
