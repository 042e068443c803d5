using System.Diagnostics;
using System.Drawing.Printing;
using System.IO;
using DortaVelCommon.Model;
using Microsoft.Reporting.WinForms;

namespace DortaVelCommon
{
    /// <summary>Renders a score report or check report from its .rdlc template, to a PDF file or to a printer.</summary>
    public static class ScoreReportFunctions
    {
        private static byte[] Render(ScoreReport oReport, string sTemplate)
        {
            LocalReport oLocal = new LocalReport { ReportPath = sTemplate };
            oLocal.DataSources.Add(new ReportDataSource("ScoreReport", new[] { oReport }));
            return oLocal.Render("PDF");
        }

        public static void ToPDF(ScoreReport oReport, string sTemplate, string sPdfFile)
        {
            File.WriteAllBytes(sPdfFile, Render(oReport, sTemplate));
        }

        /// <summary>Prints the report through the print spooler (lp), on the printer the settings name, else the default one.</summary>
        public static void PrintOut(ScoreReport oReport, string sTemplate, PrinterSettings oPrinter)
        {
            string sPdfFile = Path.GetTempFileName();
            try
            {
                ToPDF(oReport, sTemplate, sPdfFile);
                string sPrinter = oPrinter == null ? "" : "-d \"" + oPrinter.PrinterName + "\" ";
                using (Process p = Process.Start(new ProcessStartInfo("lp", sPrinter + "-t \"" + Path.GetFileNameWithoutExtension(sTemplate) + "\" \"" + sPdfFile + "\"") { UseShellExecute = false }))
                {
                    p.WaitForExit();
                    if (p.ExitCode != 0)
                        throw new System.Exception("lp returned " + p.ExitCode);
                }
            }
            finally
            {
                File.Delete(sPdfFile);
            }
        }
    }
}
