// Stand-in for CSFSRTools.exe, the security proxy's rule tool. "/DECRYPT" writes the proxy's
// rules, kept encrypted in PAC.dat beside the tool, as plain PAC.txt in the working folder;
// "/ENCRYPT" stores PAC.txt back into PAC.dat. A missing PAC.dat starts as an empty rule list.
using System;
using System.IO;
using System.Text;
using DortaVelCommon;

static class CSFSRTools
{
    static int Main(string[] args)
    {
        string store = Path.Combine(Path.GetDirectoryName(typeof(CSFSRTools).Assembly.Location.Replace('\\', '/')), "PAC.dat");
        string plain = Path.Combine(Environment.CurrentDirectory, "PAC.txt");
        if (args.Length == 1 && args[0].ToUpper() == "/DECRYPT")
        {
            string rules = File.Exists(store) ? Common.StringDecrypt(File.ReadAllText(store)) : "var userrules = [\n];\n";
            File.WriteAllText(plain, rules, new UTF8Encoding(false));
            return 0;
        }
        if (args.Length == 1 && args[0].ToUpper() == "/ENCRYPT")
        {
            File.WriteAllText(store, Common.StringEncrypt(File.ReadAllText(plain, Encoding.UTF8)));
            return 0;
        }
        Console.WriteLine("usage: CSFSRTools.exe /DECRYPT | /ENCRYPT");
        return 1;
    }
}
