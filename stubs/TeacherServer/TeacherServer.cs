// Stand-in for the teacher machine's service that proExamCheck /connectiontest talks to (TCP 999).
// One request line, fields separated by tabs; the answer lines follow, then the server closes:
//   GETSERVER <client IP>  -> "<IP>\t<name>" for itself, then for each peer it was told of
//   CONNECT <client IP> <user> <password> <share;share> <file;file>
//                         -> "OK", or the reason: wrong user or password, a share that is not a
//                            folder under its root, a file found in none of the named shares.
// Start: mono TeacherServer.exe --ip 127.0.0.1 --name TEACHER01 --root <folder> --user U --pass P
//        [--port 999] [--peer 127.0.0.2=TEACHER02 ...]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

public class TeacherServer
{
    public string IP = "127.0.0.1", Name = Environment.MachineName, Root = ".", User = "", Password = "";
    public int Port = 999;
    public List<KeyValuePair<string, string>> Peers = new List<KeyValuePair<string, string>>();
    TcpListener listener;

    public static void Main(string[] args)
    {
        var server = new TeacherServer();
        for (int i = 0; i + 1 < args.Length; i += 2)
        {
            string v = args[i + 1];
            switch (args[i])
            {
                case "--ip": server.IP = v; break;
                case "--port": server.Port = int.Parse(v); break;
                case "--name": server.Name = v; break;
                case "--root": server.Root = v; break;
                case "--user": server.User = v; break;
                case "--pass": server.Password = v; break;
                case "--peer": var p = v.Split('='); server.Peers.Add(new KeyValuePair<string, string>(p[0], p[1])); break;
            }
        }
        server.Start();
        Console.WriteLine("Teacher machine " + server.Name + " listening on " + server.IP + ":" + server.Port);
        Thread.Sleep(Timeout.Infinite);
    }

    public void Start()
    {
        listener = new TcpListener(IPAddress.Parse(IP), Port);
        listener.Start();
        new Thread(Accept) { IsBackground = true }.Start();
    }

    public void Stop() => listener.Stop();

    void Accept()
    {
        while (true)
        {
            TcpClient client;
            try { client = listener.AcceptTcpClient(); } catch (Exception) { return; }
            using (client)
            {
                var stream = client.GetStream();
                var reader = new StreamReader(stream, Encoding.UTF8);
                var writer = new StreamWriter(stream, new UTF8Encoding(false));
                foreach (var line in Answer((reader.ReadLine() ?? "").Split('\t')))
                    writer.Write(line + "\n");
                writer.Flush();
            }
        }
    }

    public IEnumerable<string> Answer(string[] f)
    {
        if (f[0] == "GETSERVER")
            return new[] { IP + "\t" + Name }.Concat(Peers.Select(p => p.Key + "\t" + p.Value));
        if (f[0] == "CONNECT" && f.Length >= 6)
            return new[] { Check(f[2], f[3], Split(f[4]), Split(f[5])) };
        return new[] { "：無法辨識的要求" };
    }

    static string[] Split(string list) => list.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

    string Check(string user, string password, string[] shares, string[] files)
    {
        if (user != User || password != Password) return "：帳號或密碼錯誤";
        foreach (var share in shares)
            if (!Directory.Exists(Path.Combine(Root, share))) return "：找不到共用資料夾 " + share;
        foreach (var file in files)
        {
            string relative = string.Join("/", file.Split(new[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries));
            if (!shares.Any(s => File.Exists(Path.Combine(Root, s, relative)))) return "：找不到檔案 " + file;
        }
        return "OK";
    }
}
