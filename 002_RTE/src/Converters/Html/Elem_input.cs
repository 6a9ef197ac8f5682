/*
 * Draws an input element as an inline Box sized like a form control. The XML constructor stores
 * the lowercased type and the raw value. CreateDocumentItem applies fixed defaults, then the
 * inline box style, then per-type changes: text, button, reset and submit inputs get an aligned
 * caption, and every other type gets a bare empty box.
 */
using System;
using System.Drawing;
using System.Collections;
using RTE.Converters.LayoutSystem;
using System.Xml;

namespace RTE.Converters.Html
{
	internal class Elem_input : HtmlElement
	{
        /// <summary>
        /// These are the defaults when the node lacks a type or value attribute. The type is
        /// lowercased on read, so TEXT compares equal to text below.
        /// </summary>
        public string inputtype = "text";
        public string inputvalue = "";

		public Elem_input(XmlNode node) : base(node)
		{
			StyleNameValues = ParseStyle(node);
            if (node.Attributes != null)
            {
                if (node.Attributes["type"] != null && node.Attributes["type"].Value != null)
                    inputtype = node.Attributes["type"].Value.ToLower();
                if (node.Attributes["value"] != null && node.Attributes["value"].Value != null)
                    inputvalue = node.Attributes["value"].Value;
            }
		}

        public Elem_input()
		{
			Tag = "input";
			OutputFormat = OutputFormat.Inline;
		}

		public override DocumentItem CreateDocumentItem(ItemContainer container)
		{
            Box box = new Box();
			box.Parent = container;
            box.OwnStyle.Border = new Border((float)1, Color.Gray);
            box.OwnStyle.Height = (float)23;
            box.OwnStyle.Width = (float)80;
            box.OwnStyle.Margin.Top = (float)2;
            box.OwnStyle.Margin.Bottom = (float)2;
            box.OwnStyle.Margin.Left = (float)3;
            box.OwnStyle.Margin.Right = (float)3;
            
            // This runs after the fixed 80 by 23 size, gray border and margins are set, so inline
            // style values applied here take effect over those defaults.
            HtmlElement.SetBoxStyle(box.OwnStyle, StyleNameValues);
            box.OwnStyle.DisplayInline = true;

            // Any other type, for example checkbox, discards the styled box and returns a fresh
            // Box with no border, size, inline flag or caption.
            if (inputtype != "text" && inputtype != "button" && inputtype != "reset" && inputtype != "submit")
            {
                box = new Box();
                box.Parent = container;
                return box;
            }

            if (inputvalue != "")
            {
                PCDATA pcdata = new PCDATA(inputvalue);
                pcdata.StyleNameValues = new Hashtable();

                if (inputtype != "text") pcdata.StyleNameValues.Add("text-align", "center");
                DocumentItem text = pcdata.CreateDocumentItem(box);

                // Caption alignment works as follows. Non-text inputs are centered. A text input
                // is centered only when its inline text-align is center and is otherwise
                // left-aligned. A text-align of right then overrides either case. The casts
                // require the created item to be a PlainText.
                if (inputtype != "text" || (StyleNameValues.ContainsKey("text-align") && StyleNameValues["text-align"].ToString() == "center"))
                    ((PlainText)text).OwnStyle.Align = Alignment.Center;
                else ((PlainText)text).OwnStyle.Align = Alignment.Left;
                
                if (StyleNameValues.ContainsKey("text-align") &&
                StyleNameValues["text-align"].ToString() == "right")
                    ((PlainText)text).OwnStyle.Align = Alignment.Right;
  
                box.Add(text);
            }

            if (inputtype != "text")
            {
                if (!StyleNameValues.ContainsKey("background-color"))
                    box.OwnStyle.FillColor = Color.Silver;
                // The border is re-applied for button-like inputs only when the inline style names
                // neither border nor border-width.
                if (!StyleNameValues.ContainsKey("border") && !StyleNameValues.ContainsKey("border-width"))
                    box.OwnStyle.Border = new Border((float)1, Color.Gray);

                // The width follows the caption length. For example, a value of OK gives 2 * 10 +
                // 16 = 36, replacing the 80 default or a styled width.
                if (inputvalue.Length > 0)
                    box.OwnStyle.Width = (float)inputvalue.Length * 10 + 16;
            }

			return box;
		}
		
		public override Hashtable CreateAttributes()
		{
			Hashtable dict = base.CreateAttributes();

			return dict;
		}

    }
}
