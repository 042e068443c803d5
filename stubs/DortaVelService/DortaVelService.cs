// Stand-in for DortaVelService, the Windows service on the exam client that the exam server pulls
// files from (UploadMethod 0): it serves the files under RootDir on Port, both read from its
// DortaVelService.exe.config, which the exam client rewrites. GET /<path> answers the file
// RootDir/<path>, or 404.
// Start: mono DortaVelService.exe   (or, for a test, new DortaVelService(root, port).Start())
using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;

public class DortaVelService
{
    readonly string root;
    readonly HttpListener listener = new HttpListener();

    public DortaVelService(string rootDir, int port)
    {
        root = Path.GetFullPath(rootDir.Replace('\\', Path.DirectorySeparatorChar));
        listener.Prefixes.Add("http://*:" + port + "/");
    }

    public static void Main()
    {
        var service = new DortaVelService(ConfigurationManager.AppSettings["RootDir"], int.Parse(ConfigurationManager.AppSettings["Port"]));
        service.Start();
        Console.WriteLine("DortaVelService serving " + service.root);
        Thread.Sleep(Timeout.Infinite);
    }

    public void Start()
    {
        listener.Start();
        new Thread(() =>
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); } catch (Exception) { return; }
                string[] parts = Uri.UnescapeDataString(context.Request.Url.AbsolutePath).Split('/').Where(p => p != "" && p != "..").ToArray();
                string file = Path.Combine(new[] { root }.Concat(parts).ToArray());
                if (File.Exists(file))
                {
                    byte[] content = File.ReadAllBytes(file);
                    context.Response.OutputStream.Write(content, 0, content.Length);
                }
                else
                    context.Response.StatusCode = 404;
                context.Response.Close();
            }
        }) { IsBackground = true }.Start();
    }

    public void Stop() => listener.Close();
}
