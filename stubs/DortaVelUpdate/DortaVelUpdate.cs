// Stand-in for DortaVelUpdate.exe, the exam client's updater. Started as
//   DortaVelUpdate.exe ",<program folder>,<FilesUpdated URL>,<program path>,<log folder>"
// it waits for the program to end, downloads the update archive (the GetUpdateZipFile route
// beside FilesUpdated), extracts it over the program folder, tells the server through FilesUpdated
// which client was updated, starts the program again from its path, and records each step in
// DortaVelUpdate.log in the log folder.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using DortaVelCommon;

static class DortaVelUpdate
{
    static void Main(string[] args)
    {
        string[] p = string.Join(" ", args).Split(',');
        string folder = p[1], filesUpdated = p[2], program = p[3], logFolder = p[4];
        Directory.CreateDirectory(logFolder);
        string log = Path.Combine(logFolder, "DortaVelUpdate.log");
        Action<string> write = s => File.AppendAllText(log, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss ") + s + Environment.NewLine);
        write("start " + string.Join(",", p));

        // The program is ended by the user's choice to update; wait until it is gone.
        for (int i = 0; i < 60 && Process.GetProcesses().Any(q => q.Id != Process.GetCurrentProcess().Id && CommandLine(q.Id).Contains(Path.GetFileName(program))); i++)
            Thread.Sleep(1000);

        string archive = Path.GetTempFileName();
        Common.DownloadFile(filesUpdated.Replace("FilesUpdated", "GetUpdateZipFile"), archive);
        if (new FileInfo(archive).Length > 0)
            Common.DoExtract(archive, folder, "");
        File.Delete(archive);
        write("updated " + folder);

        using (var client = new WebClient())
        {
            client.Headers[HttpRequestHeader.ContentType] = "application/json";
            client.UploadString(filesUpdated, "{\"Message\":\"" + Environment.MachineName + "\"}");
        }
        write("reported " + filesUpdated);

        Process.Start(new ProcessStartInfo(program) { UseShellExecute = false, WorkingDirectory = Path.GetDirectoryName(program) });
        write("restarted " + program);
    }

    static string CommandLine(int pid)
    {
        try { return File.ReadAllText("/proc/" + pid + "/cmdline").Replace('\0', ' '); }
        catch (Exception) { return ""; }
    }
}
