// Stand-in for the report viewer control (Microsoft.Reporting.WinForms): it reads the first chart of a local
// report definition (RDL 2005: data set, category, series, value and colour expressions, height) and draws it
// as horizontal bars from the named data source.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml.Linq;

namespace Microsoft.Reporting.WinForms
{
    public enum ZoomMode { Percent, FullPage, PageWidth }

    public class ReportDataSource
    {
        public ReportDataSource() { }
        public ReportDataSource(string name, object dataSourceValue) { Name = name; Value = dataSourceValue; }
        public string Name { get; set; }
        public object Value { get; set; }
    }

    public class ReportDataSourceCollection : List<ReportDataSource>
    {
        public ReportDataSource this[string name] => Find(d => d.Name == name);
    }

    public class LocalReport
    {
        internal XDocument Definition;
        public ReportDataSourceCollection DataSources { get; } = new ReportDataSourceCollection();
        public string ReportEmbeddedResource { get; set; }
        public void LoadReportDefinition(Stream report) => Definition = XDocument.Load(report);
        internal XDocument GetDefinition()
        {
            if (Definition == null && !string.IsNullOrEmpty(ReportEmbeddedResource))
                foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
                {
                    if (a.IsDynamic) continue;
                    using (var s = a.GetManifestResourceStream(ReportEmbeddedResource))
                        if (s != null) { Definition = XDocument.Load(s); break; }
                }
            return Definition;
        }
    }

    public class ReportViewer : Control
    {
        public ReportViewer() { DoubleBuffered = true; BackColor = Color.White; }
        public LocalReport LocalReport { get; private set; } = new LocalReport();
        /// <summary>
        /// These toolbar switches are only stored, since this control has no toolbar, unlike the
        /// real viewer, where they show or hide its buttons.
        /// </summary>
        public bool ShowDocumentMapButton { get; set; }
        public bool ShowFindControls { get; set; }
        public bool ShowPageNavigationControls { get; set; }
        public bool ShowProgress { get; set; }
        public bool ShowStopButton { get; set; }
        public ZoomMode ZoomMode { get; set; }

        /// <summary>The bars drawn last: category, series, value, colour.</summary>
        public List<Tuple<string, string, double, Color>> Bars { get; } = new List<Tuple<string, string, double, Color>>();

        public void Reset() { LocalReport = new LocalReport(); Bars.Clear(); Invalidate(); }

        /// <summary>
        /// Only the first Chart of the definition is read, and each row of its data set becomes one
        /// bar; the real viewer processes and renders the whole report, while this one shows
        /// nothing for any other report item.
        /// </summary>
        public void RefreshReport()
        {
            Bars.Clear();
            var def = LocalReport.GetDefinition();
            if (def != null)
            {
                XNamespace ns = def.Root.Name.Namespace;
                var chart = def.Root.Descendants(ns + "Chart").GetEnumerator();
                if (chart.MoveNext())
                {
                    var c = chart.Current;
                    string set = (string)c.Element(ns + "DataSetName");
                    string cat = Field(c.Element(ns + "CategoryGroupings"));
                    string ser = Field(c.Element(ns + "SeriesGroupings"));
                    string val = Field(c.Descendants(ns + "DataValue").FirstOrNull());
                    string col = Field(c.Descendants(ns + "BackgroundColor").FirstOrNull());
                    var ds = LocalReport.DataSources[set];
                    foreach (var row in Rows(ds?.Value))
                    {
                        var color = col == null ? Color.SteelBlue : Color.FromName(Convert.ToString(Get(row, col)));
                        Bars.Add(Tuple.Create(Convert.ToString(Get(row, cat)), Convert.ToString(Get(row, ser)),
                            Convert.ToDouble(Get(row, val) ?? 0.0, CultureInfo.InvariantCulture), color));
                    }
                }
            }
            Invalidate();
        }

        static string Field(XElement e)
        {
            if (e == null) return null;
            var m = Regex.Match(e.ToString(), @"=Fields!(\w+)\.Value");
            return m.Success ? m.Groups[1].Value : null;
        }

        static object Get(object row, string field)
        {
            if (field == null || row == null) return null;
            if (row is System.Data.DataRowView rv) return rv[field];
            return row.GetType().GetProperty(field, BindingFlags.Public | BindingFlags.Instance)?.GetValue(row);
        }

        static IEnumerable Rows(object source)
        {
            if (source is BindingSource bs) source = bs.List;
            if (source is System.Data.DataTable dt) source = dt.DefaultView;
            return source as IEnumerable ?? new object[0];
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            int y = 4, labelWidth = Width / 3, barHeight = 14;
            string lastCat = null;
            foreach (var b in Bars)
            {
                if (b.Item1 != lastCat) { g.DrawString(b.Item1, Font, Brushes.Black, 2, y); lastCat = b.Item1; }
                // Each value is clamped to 0..1 as a share of the width right of the labels, so
                // 0.5 fills half of it and 3 fills all of it, unlike a real chart, which scales
                // its own axis.
                int len = (int)(Math.Max(0, Math.Min(1, b.Item3)) * (Width - labelWidth - 8));
                using (var br = new SolidBrush(b.Item4.A == 0 ? Color.SteelBlue : b.Item4)) g.FillRectangle(br, labelWidth, y, len, barHeight);
                g.DrawString(b.Item2 + " " + b.Item3.ToString("0.00", CultureInfo.InvariantCulture), Font, Brushes.Black, labelWidth + 2, y);
                y += barHeight + 4;
            }
        }
    }

    static class XExt
    {
        public static XElement FirstOrNull(this IEnumerable<XElement> e) { foreach (var x in e) return x; return null; }
    }
}
