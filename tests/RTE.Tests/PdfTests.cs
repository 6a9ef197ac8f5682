/*
 * Exercises the HTML-to-PDF paths end to end: HTML2PDF, the layout engine fed by SafeHtmlParser,
 * the low-level PdfDocument, and the downloader that fetches pictures. Results are checked in two
 * ways: by reading the PDF bytes as text for dictionary entries, and by running the external
 * pdftotext and pdftoppm tools to see the text and pixels a viewer would show. Tests that
 * construct HTML2PDF set HttpContext.Current only for the constructor, with a page URL that
 * relative links resolve against, and clear it before Save. Local HTTP listeners on a free
 * loopback port act as the server for images and downloads.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Xml;
using RTE.Converters.CodeLib;
using RTE.Converters.Html;
using RTE.Converters.LayoutSystem;
using RTE.Converters.Pdf;
using RTE.Convertor.PDF;
using RTE.Impl;
using Xunit;
using Path = System.IO.Path;

public class PdfTests
{
	/// <summary>
	/// This page has a title, headings, a table with non-ASCII cells, an external link and a
	/// relative picture, and the layout test removes the picture because nothing serves it there.
	/// </summary>
	const string Page = "<html><head><title>Bericht</title></head><body><h1>Jahresbericht 2024</h1><h2>Firmen</h2>"
		+ "<table border=\"1\"><tr><th>Name</th><th>Ort</th></tr><tr><td>M\u00fcller AG</td><td>K\u00f6ln</td></tr></table>"
		+ "<p>Mehr unter <a href=\"http://example.org/info\">Info</a></p><img src=\"pic.png\" width=\"40\"></body></html>";

	/// <summary>
	/// These are the words a reader should get from Page, in reading order; the title and the image
	/// add no text.
	/// </summary>
	const string Words = "Jahresbericht 2024 Firmen Name Ort M\u00fcller AG K\u00f6ln Mehr unter Info";

	/// <summary>The text pdftotext reads from the PDF, words separated by single spaces (or as laid out).</summary>
	static string PdfText(byte[] pdf, bool layout = false)
	{
		string file = Path.GetTempFileName();
		File.WriteAllBytes(file, pdf);
		// pdftotext always runs with -layout and writes to standard output ("-"), and the layout
		// flag below only decides whether whitespace runs are collapsed.
		ProcessStartInfo psi = new ProcessStartInfo("pdftotext", "-layout -enc UTF-8 " + file + " -");
		psi.UseShellExecute = false;
		psi.RedirectStandardOutput = true;
		psi.RedirectStandardError = true;
		psi.StandardOutputEncoding = Encoding.UTF8;
		string text;
		using (Process p = Process.Start(psi))
		{
			text = p.StandardOutput.ReadToEnd();
			string errors = p.StandardError.ReadToEnd();
			p.WaitForExit();
			// An exit code other than 0, or any text on standard error, fails the test with that
			// text as the message.
			Assert.True(p.ExitCode == 0 && errors == "", errors);
		}
		File.Delete(file);
		return layout ? text : Regex.Replace(text, @"\s+", " ").Trim();
	}

	static byte[] Png()
	{
		// The result is a 20 by 10 all-red PNG: its size shows up in the image dictionary, and its
		// red is what the pixel scan looks for.
		using (Bitmap bitmap = new Bitmap(20, 10))
		using (MemoryStream ms = new MemoryStream())
		{
			using (Graphics g = Graphics.FromImage(bitmap))
				g.Clear(Color.Red);
			bitmap.Save(ms, ImageFormat.Png);
			return ms.ToArray();
		}
	}

	[Fact]
	public void HTML2PDF_saves_a_page_that_reads_back_with_its_text_link_and_image()
	{
		// Binding to port 0 lets the system pick a free port, which is then released so
		// HttpListener can take it.
		TcpListener free = new TcpListener(IPAddress.Loopback, 0);
		free.Start();
		int port = ((IPEndPoint)free.LocalEndpoint).Port;
		free.Stop();
		string asked = null;
		byte[] png = Png();
		using (HttpListener server = new HttpListener())
		{
			server.Prefixes.Add("http://127.0.0.1:" + port + "/");
			server.Start();
			// Only one request is accepted, the picture fetch, and its path is kept in asked.
			server.BeginGetContext(delegate (IAsyncResult ar)
			{
				HttpListenerContext c = server.EndGetContext(ar);
				asked = c.Request.Url.AbsolutePath;
				c.Response.OutputStream.Write(png, 0, png.Length);
				c.Response.Close();
			}, null);
			// The page URL /pages/page.aspx is the base that the relative pic.png resolves
			// against.
			HttpContext.Current = new HttpContext(new HttpRequest("", "http://127.0.0.1:" + port + "/pages/page.aspx", ""), new HttpResponse(TextWriter.Null));
			HTML2PDF converter;
			try
			{
				converter = new HTML2PDF(Page);
			}
			finally
			{
				// with a stand-in context, WebRequest can't read its configuration
				HttpContext.Current = null;
			}
			MemoryStream pdf = new MemoryStream();
			converter.Save(pdf);
			// One or more slashes are allowed between the folder and the file name.
			Assert.Matches("^/pages/+pic.png$", asked);
			// Code page 1252 maps every byte to exactly one character, so PDF keywords can be
			// searched as text.
			string raw = Encoding.GetEncoding(1252).GetString(pdf.ToArray());
			Assert.Contains("/Title (Bericht)", raw);
			Assert.Contains("/URI (http://example.org/info)", raw);
			// The image keeps its pixel size of 20 by 10, not the width=40 given in the tag.
			Assert.Contains("/Subtype /Image /Width 20 /Height 10", raw);
			Assert.Equal(Words.Replace(" ", ""), PdfText(pdf.ToArray()).Replace(" ", ""));   // word gaps depend on the fonts installed
		}
	}

	[Fact]
	public void HTML2PDF_spreads_a_long_page_over_pages_when_not_single_page()
	{
		StringBuilder html = new StringBuilder("<body>");
		for (int i = 1; i <= 80; i++)
			html.Append("<p>Zeile " + i + "</p>");
		HttpContext.Current = new HttpContext(new HttpRequest("", "http://127.0.0.1/page.aspx", ""), new HttpResponse(TextWriter.Null));
		MemoryStream pdf = new MemoryStream();
		try
		{
			HTML2PDF converter = new HTML2PDF(html + "</body>");
			// With single-page rendering off, the 80 paragraphs must spread over several pages.
			converter.RenderSinglePageContent = false;
			converter.Save(pdf);
		}
		finally
		{
			HttpContext.Current = null;
		}
		string raw = Encoding.GetEncoding(1252).GetString(pdf.ToArray());
		// The page tree must list at least two kids and a count from 2 to 9.
		Assert.Matches(@"/Type /Pages /Kids \[(\d+ 0 R ){2,}\] /Count [2-9]", raw);
		string text = PdfText(pdf.ToArray());
		// Checking the start and the end shows that no line is lost or reordered across page
		// breaks.
		Assert.StartsWith("Zeile 1 Zeile 2 ", text);
		Assert.EndsWith("Zeile 79 Zeile 80", text);
	}

	[Fact]
	public void HTML2PDF_places_a_spanning_cell_at_its_first_column_and_links_to_an_anchor()
	{
		HttpContext.Current = new HttpContext(new HttpRequest("", "http://127.0.0.1/page.aspx", ""), new HttpResponse(TextWriter.Null));
		HTML2PDF converter;
		try
		{
			converter = new HTML2PDF("<body><table border=\"1\" width=\"300\"><tr><td colspan=\"2\">Kopf</td></tr><tr><td>Links</td><td>Rechts</td></tr></table>"
				+ "<a href=\"#ziel\">Sprung</a><p>Mitte</p><p id=\"ziel\">Ziel</p></body>");
		}
		finally
		{
			HttpContext.Current = null;
		}
		MemoryStream pdf = new MemoryStream();
		converter.Save(pdf);
		string[] lines = PdfText(pdf.ToArray(), true).Split('\n');
		// In layout mode the spanning cell stands alone on the first line, and the second row's
		// two cells sit apart on the next line.
		Assert.Equal("Kopf", lines[0]);
		Assert.Matches("^Links +Rechts$", lines[1]);
		// Group 1 is the y of the link's destination and group 2 the lower y of its rectangle; PDF
		// y grows upward, so a target lower on the page gives a positive difference.
		Match link = Regex.Match(Encoding.ASCII.GetString(pdf.ToArray()), @"/Dest \[\d+ 0 R /XYZ 0 ([\d.]+) 0\] /Rect \[[\d.]+ ([\d.]+)");
		Assert.True(link.Success);
		// the target (Ziel) stands two lines below the link (Sprung)
		double below = double.Parse(link.Groups[2].Value, System.Globalization.CultureInfo.InvariantCulture) - double.Parse(link.Groups[1].Value, System.Globalization.CultureInfo.InvariantCulture);
		Assert.InRange(below, 10, 40);

		// a row span past the table's last row
		HttpContext.Current = new HttpContext(new HttpRequest("", "http://127.0.0.1/page.aspx", ""), new HttpResponse(TextWriter.Null));
		try
		{
			// rowspan=3 reaches past the table's only row, and the layout must still place both
			// cells.
			converter = new HTML2PDF("<body><table width=\"400\"><tr><td rowspan=\"3\">Lang<br>und<br>hoch</td><td>a</td></tr></table></body>");
		}
		finally
		{
			HttpContext.Current = null;
		}
		pdf = new MemoryStream();
		converter.Save(pdf);
		// Lang and a share the first line, and the tall cell's two further lines follow.
		Assert.Equal("Lang a und hoch", PdfText(pdf.ToArray()));
	}

	[Fact]
	public void HTML2PDF_draws_each_cell_at_its_column_width()
	{
		HttpContext.Current = new HttpContext(new HttpRequest("", "http://127.0.0.1/page.aspx", ""), new HttpResponse(TextWriter.Null));
		HTML2PDF converter;
		try
		{
			converter = new HTML2PDF("<body><table border=\"1\"><tr><td>Name</td><td>Ort</td><td>Jahr</td></tr><tr><td>M\u00fcller AG</td><td>K\u00f6ln</td><td>2024</td></tr><tr><td colspan=\"2\">Kopf</td><td>x</td></tr><tr><td>y</td><td colspan=\"2\">Fuss</td></tr></table></body>");
		}
		finally
		{
			HttpContext.Current = null;
		}
		MemoryStream pdf = new MemoryStream();
		converter.Save(pdf);
		string raw = Encoding.GetEncoding(1252).GetString(pdf.ToArray());
		// Because 1252 keeps byte offsets, string indexes work as byte offsets: "stream\n" is 7
		// bytes, and the 2-byte zlib header after it is skipped because DeflateStream reads raw
		// deflate data.
		int start = raw.IndexOf("stream\n") + 9;   // past the zlib header
		string content = new StreamReader(new DeflateStream(new MemoryStream(pdf.ToArray(), start, raw.IndexOf("endstream") - start), CompressionMode.Decompress)).ReadToEnd();
		// the cells' top and bottom borders: each ends where a column starts or at the table's right edge
		MatchCollection borders = Regex.Matches(content, @"rg (\d+) \d+ (\d+) 1 re f");
		// Four rows with 3, 3, 2 and 2 cells give 10 cells, each with a top and a bottom border,
		// so 20 rectangles of height 1.
		Assert.Equal(20, borders.Count);
		string starts = " ";
		int right = 0;
		foreach (Match border in borders)
		{
			// starts keeps every x with a space on each side, so Contains below matches whole
			// numbers only.
			starts += border.Groups[1].Value + " ";
			right = Math.Max(right, int.Parse(border.Groups[1].Value) + int.Parse(border.Groups[2].Value));
		}
		foreach (Match border in borders)
		{
			int end = int.Parse(border.Groups[1].Value) + int.Parse(border.Groups[2].Value);
			// A border that ends anywhere else means a cell was drawn wider or narrower than its
			// columns.
			Assert.True(end == right || starts.Contains(" " + end + " "), border.Value);
		}
	}

	[Fact]
	public void Layout_engine_saves_a_document_built_from_HTML()
	{
		XmlDocument xml = new XmlDocument();
		XmlElement root = xml.CreateElement("root");
		xml.AppendChild(root);
		SafeHtmlParser.ParseHtml(root, Page.Replace("<img src=\"pic.png\" width=\"40\">", ""));
		Document document = new Document();
		document.Title = "Bericht";
		document.Add(HtmlElement.CreateFromXmlNode(root.SelectSingleNode("//body")).CreateDocumentItem(document.Root));
		Layout layout = new LayoutBuilder().BuildLayout(document, new PageStyle());
		string file = Path.GetTempFileName();
		PDFGenerator.SavePDF(file, layout);
		byte[] pdf = File.ReadAllBytes(file);
		File.Delete(file);
		Assert.Equal(Words.Replace(" ", ""), PdfText(pdf).Replace(" ", ""));
		// Saving to a file and taking the bytes in memory must give the same text.
		Assert.Equal(PdfText(pdf), PdfText(PDFGenerator.GetPdfBytes(layout)));

		root.RemoveAll();
		// With automatic widths on both table and cell, building the document item must still give
		// a result.
		SafeHtmlParser.ParseHtml(root, "<body><table style=\"width:auto\"><tr><td style=\"width:auto\">x</td></tr></table></body>");
		Assert.NotNull(HtmlElement.CreateFromXmlNode(root.SelectSingleNode("//body")).CreateDocumentItem(new Document().Root));
	}

	[Fact]
	public void PdfDocument_saves_text_drawn_on_its_pages()
	{
		PdfDocument doc = new PdfDocument(PaperSize.A4);
		// The font is registered with the document before any page draws in it.
		doc.AddFontResource(StandardFont.Helvetica);
		doc.NewPage().DrawText("Hello from Cologne", 50, 700, StandardFont.Helvetica, 12, RenderMode.Fill);
		// The array overload draws one line per string, and pdftotext joins all lines of both
		// pages into one run.
		doc.NewPage().DrawText(new string[] { "Seite zwei", "(Ende)" }, 50, 700, StandardFont.Helvetica, 12, 14, RenderMode.Fill);
		string file = Path.GetTempFileName();
		doc.Save(file);
		byte[] pdf = File.ReadAllBytes(file);
		File.Delete(file);
		Assert.Equal("Hello from Cologne Seite zwei (Ende)", PdfText(pdf));
	}

	[Fact]
	public void PdfDocument_paints_a_rotated_image_unsheared()
	{
		PdfDocument doc = new PdfDocument(PaperSize.A4);
		PdfPage page = doc.NewPage();
		PdfImage image = PdfMaker.CreateImage(new Bitmap(new MemoryStream(Png())));
		// The image is added to the document and to the page's resources before the page paints
		// it.
		doc.AddXObject(image);
		page.Resources.AddXObject(image);
		page.Content.PaintImage(300, 300, 200, 50, Math.PI / 2, image);
		string file = Path.GetTempFileName();
		doc.Save(file);
		// At 72 dpi one pixel is one point, and -singlefile makes pdftoppm write the file name
		// plus .png with no page number.
		Process.Start("pdftoppm", "-r 72 -png -singlefile " + file + " " + file).WaitForExit();
		int left = int.MaxValue, right = 0, top = int.MaxValue, bottom = 0;
		using (Bitmap shown = new Bitmap(file + ".png"))
			for (int y = 0; y < shown.Height; y++)
				for (int x = 0; x < shown.Width; x++)
					if (shown.GetPixel(x, y).G < 128)
					{
						left = Math.Min(left, x); right = Math.Max(right, x);
						top = Math.Min(top, y); bottom = Math.Max(bottom, y);
					}
		File.Delete(file);
		File.Delete(file + ".png");
		// turned a quarter about its lower-left corner: 50 wide, 200 high
		Assert.InRange(right - left + 1, 49, 51);
		Assert.InRange(bottom - top + 1, 199, 201);
	}

	[Fact]
	public void Pictures_download_with_progress_resume_whole_files_and_report_errors()
	{
		string file = Path.GetTempFileName();
		File.WriteAllText(file, "0123456789");
		FileDownloader downloader = new FileDownloader();
		long total = 0;
		string state = null;
		System.Threading.ManualResetEvent failed = new System.Threading.ManualResetEvent(false);
		downloader.ProgressChanged += delegate (object sender, DownloadEventArgs e)
		{
			total = e.TotalFileSize;
			state = e.DownloadState;
			if (state != null) failed.Set();
		};
		// A file URI is read whole, and the progress event reports its size of 10 bytes.
		Assert.Equal("0123456789", Encoding.ASCII.GetString(downloader.Download(new Uri(file))));
		Assert.Equal(10, total);

		TcpListener free = new TcpListener(IPAddress.Loopback, 0);
		free.Start();
		int port = ((IPEndPoint)free.LocalEndpoint).Port;
		free.Stop();
		using (HttpListener server = new HttpListener())
		{
			server.Prefixes.Add("http://127.0.0.1:" + port + "/");
			server.Start();
			// The server thread answers two requests, and serve.Join returns only after both have
			// been answered.
			System.Threading.Thread serve = new System.Threading.Thread(delegate ()
			{
				for (int i = 0; i < 2; i++)   // a server that ignores the range: the whole file each time
				{
					HttpListenerContext c = server.GetContext();
					c.Response.ContentLength64 = 10;
					c.Response.OutputStream.Write(Encoding.ASCII.GetBytes("0123456789"), 0, 10);
					c.Response.Close();
				}
			});
			serve.Start();
			MemoryStream rest = new MemoryStream();
			rest.Write(Encoding.ASCII.GetBytes("0123"), 0, 4);
			// The stream already holds 4 bytes and the download starts at offset 4; since the
			// server sends all 10 bytes, the result must be those 10 bytes, not 14.
			downloader.Download(new Uri("http://127.0.0.1:" + port + "/pic.png"), 4, rest);
			serve.Join();
			Assert.Equal("0123456789", Encoding.ASCII.GetString(rest.ToArray()));
		}

		// For a missing file, the progress event reports a non-null state, which sets failed, and
		// that state must name the file.
		downloader.DownloadAsync(new Uri(file + ".fehlt"), 0, new MemoryStream());
		Assert.True(failed.WaitOne(10000));
		Assert.Contains(".fehlt", state);
		File.Delete(file);
	}
}
