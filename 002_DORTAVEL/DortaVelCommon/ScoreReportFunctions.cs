using System;
using System.Drawing.Printing;
using DortaVelCommon.Model;

namespace DortaVelCommon
{
    public static class ScoreReportFunctions
    {
        public static void ToPDF(ScoreReport oReport, string sTemplate, string sPdfFile)
        {
            throw new NotImplementedException("ToPDF");
        }

        public static void PrintOut(ScoreReport oReport, string sTemplate, PrinterSettings oPrinter)
        {
            throw new NotImplementedException("PrintOut");
        }
    }
}
