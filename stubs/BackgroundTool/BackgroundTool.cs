// Stand-in for the exam client's background tools, copied beside DORTAVEL.exe under their names:
// Protect.exe (the lock-down tool, started with the item name) and BELVIFENSecurityProxy.exe
// (the security proxy). Each records its start and arguments in <name>.log beside itself and runs
// until it is stopped.
using System;
using System.IO;
using System.Threading;

static class BackgroundTool
{
    static void Main(string[] args)
    {
        string exe = typeof(BackgroundTool).Assembly.Location.Replace('\\', '/');
        string log = Path.Combine(Path.GetDirectoryName(exe), Path.GetFileNameWithoutExtension(exe) + ".log");
        File.AppendAllText(log, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " start " + string.Join(" ", args) + Environment.NewLine);
        Thread.Sleep(Timeout.Infinite);
    }
}
