using System.Xml;
using RTE.Convertor.PDF;

namespace RTE.Converters.Tools
{
	/// <summary>
	/// States of the reader's parse loop; the comments give what each state expects next.
	/// </summary>
	internal enum State
	{
		Initial,      // first time through in parse, we need to do special initialization
		Markup,       // We've just seen '<', write a new node (or switch to partial if newline)
		EndTag,       // parsing an end tag, pop out of node
		Attr,         // looking for an attribute name.
		AttrValue,    // looking for an attribute value (after '=')
		Text,         // We've just seen some text they should do a
		PartialTag,   // handling the case where we didn't see <a whole tag at once.
		AutoClose,    // need to auto-pop all the auto-closable tags.
		CData,        // parsing CDATA section
		PartialText,  // Guarantees XmlNodeType.Text for first block after markup
		PseudoStartTag, // Parsing a tag name without a "<"
		Eof
	}

	public enum AttributeType
	{
		DEFAULT,
		CDATA,
		ENTITY,
		ENTITIES,
		ID,
		IDREF,
		IDREFS,
		NAME,
		NAMES,
		NMTOKEN,
		NMTOKENS,
		NUMBER,
		NUMBERS,
		NUTOKEN,
		NUTOKENS,
		NOTATION,
		ENUMERATION
	}

	public enum AttributePresence
	{
		DEFAULT,
		FIXED,
		REQUIRED,
		IMPLIED
	}
}
