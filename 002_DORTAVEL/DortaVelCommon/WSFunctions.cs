/*
 * Controls Windows services by running sc.exe and reading its text output.
 */
using System.Diagnostics;

namespace DortaVelCommon
{
    /// <summary>Windows service control through the service control tool (sc.exe query, stop, start).</summary>
    public static class WSFunctions
    {
        private static string Sc(string sArguments)
        {
            ProcessStartInfo info = new ProcessStartInfo("sc.exe", sArguments) { UseShellExecute = false, RedirectStandardOutput = true };
            using (Process p = Process.Start(info))
            {
                // Output is read to the end before WaitForExit, so a full output pipe cannot stall
                // the child process.
                string sOutput = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return sOutput;
            }
        }

        public static bool IsServiceRunning(string sServiceName)
        {
            // True when the query output contains RUNNING anywhere in its text.
            return Sc("query \"" + sServiceName + "\"").Contains("RUNNING");
        }

        public static void StopService(string sServiceName)
        {
            // The output of stop and start is discarded, so returning does not confirm that the
            // service changed state.
            Sc("stop \"" + sServiceName + "\"");
        }

        public static void StartService(string sServiceName)
        {
            Sc("start \"" + sServiceName + "\"");
        }
    }
}
