/*
 * Maps a strong node to a RichText item flagged bold in both its attributes and its font style,
 * with child XML nodes converted to elements at construction and turned into nested items.
 */
using System.Collections;
using System.Drawing;

using RTE.Converters.LayoutSystem;
using System.Xml;


namespace RTE.Converters.Html  {
	internal class Elem_strong : HtmlElement {

		public Elem_strong(XmlNode node) : base(node) {
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode childNode in node.ChildNodes) {
				ChildNodes.Add(CreateFromXmlNode(childNode));
			}
		}

		public Elem_strong() : base() {
			this.Tag = "strong";
			this.OutputFormat = OutputFormat.Inline;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container) {
			RichText richText = new RichText();
			richText.Parent = container;
			richText.Attributes["bold"] = true;

			SetItemStyle(richText.OwnStyle, StyleNameValues);

			// Doing the OR after SetItemStyle adds Bold to whatever FontStyle the parsed style
			// set, instead of replacing it.
			richText.OwnStyle.FontStyle |= FontStyle.Bold;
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
