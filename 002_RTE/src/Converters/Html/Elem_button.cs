/*
 * Renders an HTML button element as an inline, bordered Box with preset size and margins. Inline
 * style can override the preset box settings. Children are centered, and the width is recomputed
 * from the length of their text.
 */
using System.Xml;
using RTE.Converters.LayoutSystem;
using System.Drawing;
using System.Collections;


namespace RTE.Converters.Html
{
	internal class Elem_button : HtmlElement
	{
		
		public Elem_button(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
			foreach (XmlNode n in node.ChildNodes)
			{ ChildNodes.Add(CreateFromXmlNode(n)); }
		}
		public Elem_button()
		{
			Tag="button";
			this.OutputFormat=OutputFormat.Inline;

		}


		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
			Box a = new RTE.Converters.LayoutSystem.Box();
			a.Parent = container;

			// Default look: a 1-pixel gray border and an 80 by 28 box. These are set first so that
			// SetBoxStyle can override them.
			a.OwnStyle.Border = new Border(1,Color.Gray);
			a.OwnStyle.Height = 28;
			a.OwnStyle.Width = 80;
			a.OwnStyle.Margin.Left = 3;
			a.OwnStyle.Margin.Right = 3;
			a.OwnStyle.Margin.Top = 2;
			a.OwnStyle.Margin.Bottom = 2;
			a.OwnStyle.DisplayInline = true;

			SetBoxStyle(a.OwnStyle, StyleNameValues);
			// The silver fill is applied only when the style gives no background-color.
			if(!StyleNameValues.ContainsKey("background-color"))
				a.OwnStyle.FillColor = Color.Silver;
			int len = 0;

			foreach (HtmlElement o in ChildNodes)
			{
				// Mutates each child's own style table so that it defaults to centered text before
				// the child is converted.
				if(o.StyleNameValues == null)o.StyleNameValues = new Hashtable();
				if(!o.StyleNameValues.ContainsKey("text-align") || o.StyleNameValues["text-align"].ToString() ==null || o.StyleNameValues["text-align"].ToString()=="")
				o.StyleNameValues["text-align"] = "center";


				// Only PlainText and RichText results count toward the text length; other items
				// add nothing.
				DocumentItem di = o.CreateDocumentItem(a);
				if(di is PlainText)
				{
					PlainText p = di as PlainText;
						p.OwnStyle.Align = Alignment.Center;
					len += p.Chars.Length;
				}
				if(di is RichText)
				{
					RichText p = di as RichText;
						p.OwnStyle.Align = Alignment.Center;
					len += p.Chars.Length;
				}
				a.Add(di);
			}
			// Width is ten units per character plus 16; for example, 5 characters gives 66.
			// Buttons with no text keep the 80 default.
			if(len > 0)
				a.OwnStyle.Width = len*10+16;
			return a;
		}
		public override Hashtable CreateAttributes()
		{
			Hashtable hash = base.CreateAttributes();
			return hash;
		}
	}
}
