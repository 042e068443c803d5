// Stand-in for sc.exe, the Windows service control tool, for the services the exam client
// restarts: "sc.exe query|start|stop <name>". A service is a program named in sc.exe.config
// (appSettings: service name = path of its .exe); start runs it in the background and keeps its
// process id in <name>.pid beside sc.exe; stop ends that process; query answers
// "STATE : 4 RUNNING" or "STATE : 1 STOPPED", as sc.exe does.
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;

static class sc
{
    static int Main(string[] args)
    {
        if (args.Length != 2) { Console.WriteLine("usage: sc.exe query|start|stop <service>"); return 1; }
        string name = args[1];
        string pidFile = Path.Combine(Path.GetDirectoryName(typeof(sc).Assembly.Location.Replace('\\', '/')), name + ".pid");
        Process running = Running(pidFile, ConfigurationManager.AppSettings[name]);
        switch (args[0].ToLower())
        {
            case "start":
                if (running != null) { Console.WriteLine("[SC] StartService FAILED 1056: already running."); return 1056; }
                string exe = ConfigurationManager.AppSettings[name];
                if (exe == null || !File.Exists(exe)) { Console.WriteLine("[SC] OpenService FAILED 1060: no such service."); return 1060; }
                // In the background with its own output file, so the caller reading sc's output is not kept waiting.
                var sh = new ProcessStartInfo("/bin/sh", "-c 'mono \"$0\" >> \"$0.log\" 2>&1 & echo $!' '" + exe + "'")
                {
                    UseShellExecute = false,
                    RedirectStandardOutput = true,
                    WorkingDirectory = Path.GetDirectoryName(exe)
                };
                using (var p = Process.Start(sh))
                {
                    File.WriteAllText(pidFile, p.StandardOutput.ReadLine());
                    p.WaitForExit();
                }
                Console.WriteLine("SERVICE_NAME: " + name + "\n        STATE              : 2  START_PENDING");
                return 0;
            case "stop":
                if (running == null) { Console.WriteLine("[SC] ControlService FAILED 1062: not started."); return 1062; }
                running.Kill();
                running.WaitForExit(5000);
                File.Delete(pidFile);
                Console.WriteLine("SERVICE_NAME: " + name + "\n        STATE              : 3  STOP_PENDING");
                return 0;
            default:
                Console.WriteLine("SERVICE_NAME: " + name + "\n        STATE              : " + (running != null ? "4  RUNNING" : "1  STOPPED"));
                return 0;
        }
    }

    /// <summary>The service's process, when the recorded id is still a running copy of its program.</summary>
    static Process Running(string pidFile, string exe)
    {
        try
        {
            int pid = int.Parse(File.ReadAllText(pidFile));
            var p = Process.GetProcessById(pid);
            return p.HasExited || !File.ReadAllText("/proc/" + pid + "/cmdline").Contains(exe) ? null : p;
        }
        catch (Exception) { return null; }
    }
}
