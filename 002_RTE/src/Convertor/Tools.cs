/*
 * Declares the Css struct, whose Type field takes a CssType, plus enums for length kind, file or
 * URL source, alignment and normal, sub or superscript raise.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Xml.XPath;
using System.Drawing.Imaging;
using RTE.Convertor.PDF;

namespace RTE.Convertor
{
	public struct Css
	{
		public string Name;
		public string Value;
		public CssType Type;
		public string For;
	}

	public enum CssType
	{
		ForTag,
		ForClass,
		ForAll
	}

	public enum LengthType
	{
		Length,
		Rate
	}

	public enum FileType
	{
		File,
		URL
	}

	public enum Alignment
	{
		Default,
		Left,
		Right,
		Center
	}

	public enum RaiseType
	{
		Normal,
		Sub,
		Sup
	}
}
