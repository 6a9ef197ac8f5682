/*
 * Lets HTML be read as XML through the standard XmlReader API, and writes XML back out as HTML.
 * SgmlReader parses the whole input on first use and hands every reader call to an XmlNodeReader
 * over the parsed nodes. Options must be set before the first read, because the parse applies them
 * once. HtmlWriter tracks open element names on a stack, so each end tag knows whether its element
 * is void and can be closed as an empty tag.
 */
using System;
using System.IO;
using System.Xml;
using RTE.Impl;

namespace RTE.Tools
{
	/// <summary>
	/// Reads HTML tag soup as well-formed XML: the input is parsed by SafeHtmlParser (which closes
	/// open tags and lower-cases names) and the resulting nodes are read through an XmlNodeReader.
	/// Only the HTML doctype is known; the input is parsed on the first read.
	/// </summary>
	public class SgmlReader : XmlReader
	{
		/// <summary>
		/// Only HTML is accepted; any other value makes the first read throw NotSupportedException.
		/// </summary>
		private string _doctype = "HTML";
		private TextReader _input;
		private CaseFolding _folding = CaseFolding.None;
		private WhitespaceHandling _whitespace = WhitespaceHandling.All;
		private XmlReader _reader;

		public SgmlReader()
		{
		}

		public string DocType
		{
			get { return _doctype; }
			set { _doctype = value; }
		}

		public TextReader InputStream
		{
			get { return _input; }
			// Setting a new input drops the parsed reader, so the next call parses the new text.
			set { _input = value; _reader = null; }
		}

		public CaseFolding CaseFolding
		{
			get { return _folding; }
			set { _folding = value; }
		}

		public WhitespaceHandling WhitespaceHandling
		{
			get { return _whitespace; }
			set { _whitespace = value; }
		}

		private XmlReader Reader
		{
			get
			{
				// The parse happens here, on the first property or method call that goes through
				// Reader, and not only on Read. Accessing NodeType before Read also triggers it.
				if (_reader == null)
				{
					if (_input == null)
						throw new InvalidOperationException("InputStream is not set");
					// The comparison ignores case, so "html" or "Html" also pass.
					if (string.Compare(_doctype, "HTML", true) != 0)
						throw new NotSupportedException("DocType " + _doctype);
					XmlDocument doc = new XmlDocument();
					// The parser fills an element, so a throwaway root holds its output until the
					// nodes move into the fragment.
					XmlElement root = doc.CreateElement("root");
					doc.AppendChild(root);
					SafeHtmlParser.ParseHtml(root, _input.ReadToEnd());
					XmlDocumentFragment frag = doc.CreateDocumentFragment();
					while (root.FirstChild != null)
					{
						// The node must leave root before it is appended. FoldUpper returns a new
						// element and leaves the old one in place, so without RemoveChild the loop
						// would never advance.
						XmlNode node = root.RemoveChild(root.FirstChild);
						if (_folding == CaseFolding.ToUpper)
							node = FoldUpper(doc, node);
						frag.AppendChild(node);
					}
					// This runs after folding and trims the whole fragment tree. Example: "<p>
					// <b>x</b></p>" loses the blank text between p and b.
					if (_whitespace == WhitespaceHandling.None)
						RemoveWhitespace(frag);
					_reader = new XmlNodeReader(frag);
				}
				return _reader;
			}
		}

		/// <summary>
		/// The parser gives lower-case names; ToUpper rebuilds the elements with upper-case names.
		/// </summary>
		private static XmlNode FoldUpper(XmlDocument doc, XmlNode node)
		{
			XmlElement e = node as XmlElement;
			if (e == null) return node;
			// The element is rebuilt with upper-case names, and its children are moved into it
			// recursively. Example: <a href="x">t</a> becomes <A HREF="x">t</A>, and the text node
			// is kept as is.
			XmlElement u = doc.CreateElement(e.Name.ToUpper());
			foreach (XmlAttribute a in e.Attributes)
				u.SetAttribute(a.Name.ToUpper(), a.Value);
			while (e.FirstChild != null)
				u.AppendChild(FoldUpper(doc, e.RemoveChild(e.FirstChild)));
			return u;
		}

		private static void RemoveWhitespace(XmlNode node)
		{
			for (XmlNode c = node.FirstChild; c != null; )
			{
				// The next sibling is read before any removal, because a removed node no longer
				// links to its siblings.
				XmlNode next = c.NextSibling;
				// Text made only of whitespace counts the same as Whitespace nodes. The contents
				// of pre elements, matched in any case, are kept untouched.
				if ((c.NodeType == XmlNodeType.Text && c.Value.Trim().Length == 0) || c.NodeType == XmlNodeType.Whitespace)
					node.RemoveChild(c);
				else if (c.NodeType == XmlNodeType.Element && c.Name.ToLower() != "pre")
					RemoveWhitespace(c);
				c = next;
			}
		}

		public override XmlNodeType NodeType { get { return Reader.NodeType; } }
		public override string LocalName { get { return Reader.LocalName; } }
		public override string Name { get { return Reader.Name; } }
		public override string NamespaceURI { get { return Reader.NamespaceURI; } }
		public override string Prefix { get { return Reader.Prefix; } }
		public override string Value { get { return Reader.Value; } }
		public override int Depth { get { return Reader.Depth; } }
		public override string BaseURI { get { return Reader.BaseURI; } }
		public override bool IsEmptyElement { get { return Reader.IsEmptyElement; } }
		public override int AttributeCount { get { return Reader.AttributeCount; } }
		public override bool EOF { get { return Reader.EOF; } }
		/// <summary>
		/// This property reports Initial without forcing the parse.
		/// </summary>
		public override ReadState ReadState { get { return _reader == null ? ReadState.Initial : _reader.ReadState; } }
		public override XmlNameTable NameTable { get { return Reader.NameTable; } }
		public override string GetAttribute(int i) { return Reader.GetAttribute(i); }
		public override string GetAttribute(string name) { return Reader.GetAttribute(name); }
		public override string GetAttribute(string name, string ns) { return Reader.GetAttribute(name, ns); }
		public override string LookupNamespace(string prefix) { return Reader.LookupNamespace(prefix); }
		public override bool MoveToAttribute(string name) { return Reader.MoveToAttribute(name); }
		public override bool MoveToAttribute(string name, string ns) { return Reader.MoveToAttribute(name, ns); }
		public override void MoveToAttribute(int i) { Reader.MoveToAttribute(i); }
		public override bool MoveToElement() { return Reader.MoveToElement(); }
		public override bool MoveToFirstAttribute() { return Reader.MoveToFirstAttribute(); }
		public override bool MoveToNextAttribute() { return Reader.MoveToNextAttribute(); }
		public override bool Read() { return Reader.Read(); }
		public override bool ReadAttributeValue() { return Reader.ReadAttributeValue(); }
		public override void ResolveEntity() { Reader.ResolveEntity(); }
		public override void Close()
		{
			// Both the node reader and the input text reader are closed.
			if (_reader != null) _reader.Close();
			if (_input != null) _input.Close();
		}
	}

	/// <summary>
	/// XmlTextWriter that writes HTML's void elements (br, img, ...) as empty tags and every other
	/// element with an end tag, so that an empty div stays &lt;div&gt;&lt;/div&gt;.
	/// </summary>
	public class HtmlWriter : XmlTextWriter
	{
		/// <summary>
		/// Each name sits between commas, so a lookup of ",br," cannot match a longer name such as
		/// "base" by accident.
		/// </summary>
		const string const_voidtags = ",area,base,basefont,br,col,embed,frame,hr,img,input,isindex,link,meta,param,wbr,";

		private System.Collections.Stack _names = new System.Collections.Stack();

		public HtmlWriter(TextWriter writer)
			: base(writer)
		{
		}

		public override void WriteStartElement(string prefix, string localName, string ns)
		{
			_names.Push(localName);
			base.WriteStartElement(prefix, localName, ns);
		}

		public override void WriteEndElement()
		{
			// If the stack is empty, the name is "", and it gets a full end tag. Example: for
			// "img" the lookup is ",img,", which is found, so it is written as <img />. A "div" is
			// written as <div></div>.
			string name = _names.Count > 0 ? (string)_names.Pop() : "";
			if (const_voidtags.IndexOf("," + name.ToLower() + ",") != -1)
				base.WriteEndElement();
			else
				base.WriteFullEndElement();
		}

		public override void WriteFullEndElement()
		{
			// The name is popped so the stack stays in step with the open elements.
			if (_names.Count > 0) _names.Pop();
			base.WriteFullEndElement();
		}
	}
}
