/*
 * Declares SGML content-model enums for occurrence, group connectors, literal and declared-content
 * kinds, and case folding, each numbered from zero.
 */
using System.Xml.XPath;

namespace RTE.Converters.Tools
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
}
