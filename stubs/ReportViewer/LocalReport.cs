// Stand-in for the report viewer's LocalReport (Microsoft.Reporting.WinForms), which no package
// here provides. It is a plain renderer: it reads the report items of the .rdlc template (each
// Textbox's Value and each Image's Value, in document order), takes "=Fields!Name.Value" from the
// object of the first data source, and writes them top to bottom into a real PDF (PDFsharp, with
// the Chinese font of the machine). Render("PDF") gives the PDF's bytes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace Microsoft.Reporting.WinForms
{
    public class ReportDataSource
    {
        public ReportDataSource(string name, object value) { Name = name; Value = value; }
        public string Name { get; set; }
        public object Value { get; set; }
    }

    public class LocalReport
    {
        public string ReportPath { get; set; }
        public List<ReportDataSource> DataSources { get; } = new List<ReportDataSource>();

        public byte[] Render(string format)
        {
            if (!string.Equals(format, "PDF", StringComparison.OrdinalIgnoreCase))
                throw new NotSupportedException("This renderer writes PDF only.");
            if (GlobalFontSettings.FontResolver == null)
                GlobalFontSettings.FontResolver = new MachineFontResolver();

            object data = DataSources.Select(d => d.Value).FirstOrDefault();
            if (data is System.Collections.IEnumerable list && !(data is string))
                data = list.Cast<object>().FirstOrDefault();

            var document = new PdfDocument();
            PdfPage page = document.AddPage();
            XGraphics gfx = XGraphics.FromPdfPage(page);
            var font = new XFont("Report", 11);
            double y = 40;
            foreach (XElement item in XDocument.Load(ReportPath).Descendants().Where(e => e.Name.LocalName == "Textbox" || e.Name.LocalName == "Image"))
            {
                string value = Evaluate(item.Elements().FirstOrDefault(e => e.Name.LocalName == "Value")?.Value ?? "", data);
                if (item.Name.LocalName == "Image")
                {
                    if (value != "" && File.Exists(value))
                        using (XImage image = XImage.FromFile(value))
                        {
                            gfx.DrawImage(image, 40, y, 120, 120);
                            y += 130;
                        }
                    continue;
                }
                foreach (string line in value.Split('\n'))
                {
                    if (y > page.Height.Point - 40)
                    {
                        page = document.AddPage();
                        gfx = XGraphics.FromPdfPage(page);
                        y = 40;
                    }
                    gfx.DrawString(line.TrimEnd('\r'), font, XBrushes.Black, new XPoint(40, y));
                    y += 16;
                }
            }
            using (var ms = new MemoryStream())
            {
                document.Save(ms);
                return ms.ToArray();
            }
        }

        /// <summary>A literal, or an expression of literals and =Fields!Name.Value joined by &amp;.</summary>
        static string Evaluate(string expression, object data)
        {
            if (!expression.StartsWith("=")) return expression;
            return string.Concat(Regex.Matches(expression.Substring(1), "Fields!(\\w+)\\.Value|\"([^\"]*)\"").Cast<Match>().Select(m =>
                m.Groups[1].Success ? Convert.ToString(data?.GetType().GetProperty(m.Groups[1].Value)?.GetValue(data)) ?? "" : m.Groups[2].Value));
        }

        /// <summary>Every font of a report is the machine's Chinese font (fonts-arphic-bsmi00lp, Latin letters and digits included), so Chinese text shows.</summary>
        class MachineFontResolver : IFontResolver
        {
            const string FontFile = "/usr/share/fonts/truetype/arphic-bsmi00lp/bsmi00lp.ttf";
            public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic) => new FontResolverInfo("Report");
            public byte[] GetFont(string faceName) => File.ReadAllBytes(FontFile);
        }
    }
}
