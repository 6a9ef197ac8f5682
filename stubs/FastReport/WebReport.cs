// Stand-in for FastReport's WebReport control (FastReport is not served here and is not rebuilt).
// It renders the report file's name, the parameters and each registered table as plain HTML tables.
using System;
using System.Globalization;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace FastReport.Web
{
    public class WebReport : WebControl
    {
        readonly Report report = new Report();
        bool prepared;

        /// <summary>Raised just before the report is prepared, so parameters set in the handler are shown.</summary>
        public event EventHandler StartReport;

        public WebReport() : base(HtmlTextWriterTag.Div)
        {
            Zoom = 1;
        }

        public Report Report
        {
            get { return report; }
        }

        /// <summary>The report file ("~/Reporting/x.frx"); setting it keeps the registered data.</summary>
        public string ReportFile
        {
            get { return report.FileName ?? ""; }
            set { report.FileName = value; }
        }

        /// <summary>Scale of the output, 1 = 100 %.</summary>
        public float Zoom { get; set; }

        /// <summary>Raises StartReport and marks the report prepared; does nothing without a report file.</summary>
        public void Prepare()
        {
            if (ReportFile.Length == 0) return;
            StartReport?.Invoke(this, EventArgs.Empty);
            prepared = true;
        }

        protected override void AddAttributesToRender(HtmlTextWriter writer)
        {
            base.AddAttributesToRender(writer);
            writer.AddStyleAttribute(HtmlTextWriterStyle.FontSize, (Zoom * 100).ToString(CultureInfo.InvariantCulture) + "%");
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            if (!prepared) Prepare();
            if (!prepared) return;
            writer.Write("<h3>" + HttpUtility.HtmlEncode(report.Title) + "</h3>");
            foreach (var section in report.Sections())
            {
                writer.Write("<table class=\"fr-table\" border=\"1\" cellspacing=\"0\" cellpadding=\"3\"><caption>"
                    + HttpUtility.HtmlEncode(section.Key) + "</caption>");
                string cell = "th";
                foreach (string[] row in section.Value)
                {
                    writer.Write("<tr>");
                    foreach (string text in row)
                        writer.Write("<" + cell + ">" + HttpUtility.HtmlEncode(text) + "</" + cell + ">");
                    writer.Write("</tr>");
                    cell = "td";
                }
                writer.Write("</table>");
            }
        }
    }
}
