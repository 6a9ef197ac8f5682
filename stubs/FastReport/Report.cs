// Stand-in for FastReport's Report (FastReport, a report renderer, is not served here and is not
// rebuilt). It keeps the data and parameters a page hands over and gives them back as plain tables
// for WebReport and PDFExport; it reads no .frx file and lays out nothing.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using FastReport.Data;

namespace FastReport
{
    public class Report
    {
        readonly List<DataTable> tables = new List<DataTable>();
        readonly List<Parameter> parameters = new List<Parameter>();

        /// <summary>The report file (WebReport.ReportFile); only its name is shown.</summary>
        public string FileName { get; set; }

        /// <summary>Registers every table of the set under its name; a table of the same name is replaced.</summary>
        public void RegisterData(DataSet data)
        {
            foreach (DataTable table in data.Tables)
            {
                tables.RemoveAll(t => t.TableName == table.TableName);
                tables.Add(table);
            }
        }

        /// <summary>Sets a parameter, creating it when it isn't defined yet.</summary>
        public void SetParameterValue(string complexName, object value)
        {
            Parameter p = parameters.Find(x => x.Name == complexName);
            if (p == null) parameters.Add(p = new Parameter { Name = complexName });
            p.Value = value;
        }

        internal string Title
        {
            get { return Path.GetFileName((FileName ?? "").Replace('\\', '/')); }
        }

        /// <summary>The report as plain tables: the parameters, then each registered table; row 0 is the header.</summary>
        internal List<KeyValuePair<string, List<string[]>>> Sections()
        {
            var result = new List<KeyValuePair<string, List<string[]>>>();
            var rows = new List<string[]> { new[] { "Name", "Wert" } };
            foreach (Parameter p in parameters) rows.Add(new[] { p.Name, Text(p.Value) });
            result.Add(new KeyValuePair<string, List<string[]>>("Parameter", rows));
            foreach (DataTable table in tables)
            {
                rows = new List<string[]>();
                var header = new string[table.Columns.Count];
                for (int i = 0; i < header.Length; i++) header[i] = table.Columns[i].ColumnName;
                rows.Add(header);
                foreach (DataRow row in table.Rows)
                    rows.Add(Array.ConvertAll(row.ItemArray, Text));
                result.Add(new KeyValuePair<string, List<string[]>>(table.TableName, rows));
            }
            return result;
        }

        static string Text(object value)
        {
            return value == null || value is DBNull ? "" : Convert.ToString(value, CultureInfo.CurrentCulture);
        }
    }
}

namespace FastReport.Data
{
    /// <summary>Stand-in for FastReport's report parameter.</summary>
    public class Parameter
    {
        public string Name { get; set; }
        public object Value { get; set; }
    }
}
