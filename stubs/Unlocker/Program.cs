// Stand-in for Unlocker.exe, the outside tool that frees a locked folder ("Unlocker.exe <path> /S").
// It records each request as one line in Unlocker.log beside itself: the path it frees (its first
// argument) and the switches.
using System;
using System.IO;
using System.Linq;

static class Program
{
    static void Main(string[] args)
    {
        // Started by a Windows path, this assembly's location may hold backslashes.
        string dir = Path.GetDirectoryName(typeof(Program).Assembly.Location.Replace('\\', '/'));
        string log = Path.Combine(dir, "Unlocker.log");
        File.AppendAllText(log, string.Join(" ", args.Take(1).Concat(args.Skip(1).Where(a => a.StartsWith("/")))) + Environment.NewLine);
    }
}
