/*
 * Declares the nine RTF object kinds, numbered from zero.
 */
namespace RTE.Convertor.RTF
{
	public enum RTFObjectType
	{
		None,
		KeyWord,
		Control,
		Text,
		EOF,
		GroupStart,
		GroupEnd,
		Root,
		Group
	}
}
