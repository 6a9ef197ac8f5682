/*
 * Checks that SafeHtmlParser turns tag soup into well-formed XML under a given element, decodes
 * entities and keeps the text between elements.
 */
using System.Xml;
using RTE.Impl;
using Xunit;

public class SafeHtmlParserTests
{
	static XmlElement Parse(string html)
	{
		XmlDocument doc = new XmlDocument();
		XmlElement root = doc.CreateElement("root");
		doc.AppendChild(root);
		SafeHtmlParser.ParseHtml(root, html);
		return root;
	}

	[Fact]
	public void Tag_soup_becomes_well_formed_elements()
	{
		XmlElement root = Parse("<P>Eins<br>zwei <b>fett</p></b>drei");
		XmlDocument check = new XmlDocument();
		// LoadXml of the result throws unless it is well formed.
		check.LoadXml(root.OuterXml);
		Assert.Equal("Einszwei fettdrei", check.DocumentElement.InnerText);
		Assert.NotNull(check.SelectSingleNode("//br"));
		// A bare & stays as text, and &lt; is decoded.
		Assert.Equal("Salz & Pfeffer <3", Parse("Salz & Pfeffer &lt;3").InnerText);
		Assert.Equal("fett kursiv", Parse("<b>fett</b> <i>kursiv</i>").InnerText);
	}
}
