/*
 * Tests the HTML-to-RTF converter's escaping, lists and tables. One test checks that LibreOffice
 * reads the output back as the same text. Another checks that converting RTF to HTML and back is
 * stable.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Xml;
using RTE.Convertor.RTF;
using Xunit;

public class ConvertorTests
{
	[Fact]
	public void HTML2RTF_escapes_umlauts_and_keeps_paragraphs_and_bold()
	{
		// The ü, ß and ö must become `\'` hex escapes. The braces and backslash must be escaped,
		// and '€' maps to `\'80`.
		string rtf = new HTML2RTF("<p>Gr\u00fc\u00dfe aus <b>K\u00f6ln</b> {\\}</p><p>\u20ac 5<br>Ende</p>").RTF.ToString();
		Assert.StartsWith(@"{\rtf1\ansi", rtf);
		Assert.Contains(@"Gr\'fc\'dfe aus {\b K\'f6ln} \{\\\}\par", rtf);
		Assert.Contains(@"\'80 5\line Ende\par", rtf);
		// All non-ASCII text must have been escaped.
		foreach (char c in rtf) Assert.True(c < 128);
	}

	[Fact]
	public void HTML2RTF_is_read_by_LibreOffice_as_the_same_text()
	{
		string dir = Path.Combine(Path.GetTempPath(), "rte-lo-" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(dir);
		File.WriteAllText(Path.Combine(dir, "t.rtf"), new HTML2RTF("<p>Gr\u00fc\u00dfe aus <b>K\u00f6ln</b>, \u00c4rger &amp; \u20ac</p><ul><li>S\u00fc\u00df</li></ul>").RTF.ToString());
		// A private profile directory keeps headless LibreOffice apart from any running instance.
		// `soffice` must be on the PATH.
		ProcessStartInfo psi = new ProcessStartInfo("soffice", "-env:UserInstallation=file://" + dir + "/profile --headless --convert-to txt:Text --outdir " + dir + " " + dir + "/t.rtf");
		psi.UseShellExecute = false;
		psi.RedirectStandardOutput = true;
		using (Process p = Process.Start(psi))
		{
			p.StandardOutput.ReadToEnd();
			p.WaitForExit();
		}
		string text = File.ReadAllText(Path.Combine(dir, "t.txt"));
		Directory.Delete(dir, true);
		// The `\r` characters are removed so line endings do not matter. The list item is expected
		// as a bullet, a tab, then the text.
		Assert.Equal("Gr\u00fc\u00dfe aus K\u00f6ln, \u00c4rger & \u20ac\n\u2022\tS\u00fc\u00df\n", text.Replace("\r", ""));
	}

	[Fact]
	public void HTML2RTF_lists_and_tables()
	{
		string rtf = new HTML2RTF("<ol><li>eins</li><li>zwei</li></ol><table><tr><td>a</td><td>b</td></tr></table>").RTF.ToString();
		Assert.Contains(@"\li360 1.\tab eins\par", rtf);
		Assert.Contains(@"\li360 2.\tab zwei\par", rtf);
		Assert.Contains(@"\intbl a\cell", rtf);
		Assert.Contains(@"\intbl b\cell", rtf);
		Assert.Contains(@"\row", rtf);
	}

	[Fact]
	public void RTF_load_and_save_gives_the_same_RTF_again_lists_included()
	{
		string rtf = new HTML2RTF(new RTF2HTML(@"{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs20 Absatz\par\pard\li360 \bullet\tab eins\par}").HTML).RTF.ToString();
		// After one pass the RTF must stay unchanged when converted to HTML and back again.
		Assert.Equal(rtf, new HTML2RTF(new RTF2HTML(rtf).HTML).RTF.ToString());
		// The input's `\bullet` comes back as the escaped byte `\'95`.
		Assert.Contains(@"\li360 \'95\tab eins\par", rtf);
	}
}
