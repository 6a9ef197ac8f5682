// Stand-in for FastReport's exports (FastReport is not served here and is not rebuilt).
// PDFExport writes the report's tables (the same ones WebReport shows) as a plain-text PDF.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace FastReport.Export
{
    public abstract class ExportBase
    {
        public abstract void Export(Report report, Stream stream);
    }
}

namespace FastReport.Export.Pdf
{
    public class PDFExport : ExportBase
    {
        const int Top = 800, Bottom = 40, Left = 40, Width = 515, Leading = 12;

        /// <summary>
        /// Writes the parameters and registered tables as lines of Helvetica text onto as many A4
        /// pages as needed, each cell cut to fit an equal share of the width. FastReport's
        /// PDFExport instead renders the report's designed pages.
        /// </summary>
        public override void Export(Report report, Stream stream)
        {
            // Each line is a list of cells; a cell's column is its index in the line.
            var lines = new List<string[]> { new[] { report.Title }, new string[0] };
            foreach (var section in report.Sections())
            {
                lines.Add(new[] { section.Key });
                lines.AddRange(section.Value);
                lines.Add(new string[0]);
            }

            var pages = new List<StringBuilder>();
            StringBuilder content = null;
            int y = Bottom;
            foreach (string[] line in lines)
            {
                if (y - Leading < Bottom)
                {
                    pages.Add(content = new StringBuilder("BT /F1 9 Tf\n"));
                    y = Top + Leading;
                }
                y -= Leading;
                int column = line.Length == 1 ? Width : Width / Math.Max(line.Length, 1);
                for (int i = 0; i < line.Length; i++)
                {
                    string text = line[i];
                    int max = column / 5 - 1;   // about 5 points a character at 9 points Helvetica
                    if (text.Length > max) text = text.Substring(0, Math.Max(max, 0));
                    content.Append("1 0 0 1 ").Append(Left + i * column).Append(' ').Append(y)
                           .Append(" Tm (").Append(Escape(text)).Append(") Tj\n");
                }
            }

            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            Action<string> add = body =>
            {
                offsets.Add(pdf.Length);
                pdf.Append(offsets.Count).Append(" 0 obj\n").Append(body).Append("\nendobj\n");
            };
            var kids = new StringBuilder();
            for (int i = 0; i < pages.Count; i++) kids.Append(4 + 2 * i).Append(" 0 R ");
            add("<< /Type /Catalog /Pages 2 0 R >>");
            add("<< /Type /Pages /Kids [" + kids + "] /Count " + pages.Count + " >>");
            add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>");
            for (int i = 0; i < pages.Count; i++)
            {
                string ops = pages[i].Append("ET").ToString();
                add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents "
                    + (5 + 2 * i) + " 0 R >>");
                add("<< /Length " + ops.Length + " >>\nstream\n" + ops + "\nendstream");
            }
            int xref = pdf.Length;
            pdf.Append("xref\n0 ").Append(offsets.Count + 1).Append("\n0000000000 65535 f \n");
            foreach (int offset in offsets) pdf.Append(offset.ToString("D10")).Append(" 00000 n \n");
            pdf.Append("trailer\n<< /Size ").Append(offsets.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n")
               .Append(xref).Append("\n%%EOF\n");

            byte[] bytes = Encoding.ASCII.GetBytes(pdf.ToString());
            stream.Write(bytes, 0, bytes.Length);
        }

        // A PDF string in WinAnsi (Latin-1 for the letters used here), ASCII only: others as octal escapes.
        static string Escape(string text)
        {
            // Characters above 255 become '?', since only the standard Helvetica font is used,
            // whereas FastReport can embed fonts for them.
            var sb = new StringBuilder();
            foreach (char c in text)
            {
                if (c == '\\' || c == '(' || c == ')') sb.Append('\\').Append(c);
                else if (c < 32) sb.Append(' ');
                else if (c < 127) sb.Append(c);
                else if (c <= 255) sb.Append('\\').Append(Convert.ToString(c, 8).PadLeft(3, '0'));
                else sb.Append('?');
            }
            return sb.ToString();
        }
    }
}
