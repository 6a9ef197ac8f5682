/*
 * Declares SGML parsing enums under RTE.Tools: occurrence and grouping, literal and
 * declared-content kinds, case folding, parser states, and attribute types and presence. Members
 * match RTE.Converters.Tools by name and order, but they are separate types.
 */
namespace RTE.Tools
{
	public enum Occurrence
	{
		Required,
		Optional,
		ZeroOrMore,
		OneOrMore
	}

	public enum GroupType
	{
		None,
		And,
		Or,
		Sequence
	}

	public enum LiteralType
	{
		CDATA,
		SDATA,
		PI
	}

	public enum DeclaredContent
	{
		Default,
		CDATA,
		RCDATA,
		EMPTY
	}

	public enum CaseFolding
	{
		None,
		ToUpper,
		ToLower
	}

	internal enum State
	{
		Initial,
		Markup,
		EndTag,
		Attr,
		AttrValue,
		Text,
		PartialTag,
		AutoClose,
		CData,
		PartialText,
		PseudoStartTag,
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
