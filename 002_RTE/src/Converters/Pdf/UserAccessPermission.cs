using System;

namespace RTE.Converters.Pdf
{
	/// <summary>
	/// Do define what a user can or can't do with a given PDF.
	/// </summary>
	[Flags]
	public enum UserAccessPermission : uint
	{
		/// <summary>No access AKA total prohibition.</summary>
		None					= 0xFFFFF0C0,
		/// <summary>Printing allowed, in a degraded way (low resolution).</summary>
		Print					= 0x00000004,
		/// <summary>Document modification allowed (including forms).</summary>
		Modify					= 0x00000008,
		/// <summary>Copy/Paste allowed.</summary>
		CopyContent				= 0x00000010,
		/// <summary>Edit annotations allowed.</summary>
		EditAnnotations			= 0x00000020,
		/// <summary>Fill form fields allowed.</summary>
		FillFormFields			= 0x00000100,
		/// <summary>
		/// Bit 10: extraction of text and graphics for accessibility.
		/// </summary>
		CopyContentForAccessiblility	= 0x00000200,
		/// <summary>
		/// Bit 11: inserting, rotating or deleting pages.
		/// </summary>
		Assemble				= 0x00000400,
		/// <summary>Printing (including faithful rendition) allowed.</summary>
		PrintFaithful			= 0x00000800
	}
}
