/*
 * Turns a parsed span node into a RichText item: the constructor keeps the node's style values and
 * converted children, and CreateDocumentItem later applies those values and nests each child's
 * item.
 */
using System.Collections;

using RTE.Converters.LayoutSystem;
using System.Xml;


namespace RTE.Converters.Html {
	internal class Elem_span : HtmlElement {

		public Elem_span(XmlNode node) : base(node) {
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode childNode in node.ChildNodes) {
				ChildNodes.Add(CreateFromXmlNode(childNode));
			}
		}

		public Elem_span() : base() {
			this.Tag = "span";
			this.OutputFormat = OutputFormat.Inline;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container) {
			RichText richText = new RichText();
			richText.Parent = container;

			SetRichTextAttributes(richText, StyleNameValues);

			foreach (HtmlElement childElem in ChildNodes) {
				// Each child gets the outer container, not richText, as its container argument.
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
