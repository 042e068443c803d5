// Stand-in for CSF_Encryption.exe, the outside tool proExamCheck runs for every INI value:
// "CSF_Encryption.exe <value> True" encrypts, "... False" decrypts; it prints ExecResult=<text>.
// An empty value arrives as the flag alone. Values are AES-encrypted and written as Base64.
using System;
using System.Security.Cryptography;
using System.Text;

static class Program
{
    static readonly byte[] Key = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("CSF_Encryption stand-in"));

    static int Main(string[] args)
    {
        if (args.Length == 0) { Console.WriteLine("usage: CSF_Encryption.exe <value> True|False"); return 1; }
        string value = args.Length > 1 ? args[0] : "";
        bool encrypt = args[args.Length - 1].Equals("True", StringComparison.OrdinalIgnoreCase);
        string result = "";
        try { result = value == "" ? "" : encrypt ? Encrypt(value) : Decrypt(value); }
        catch (FormatException) { }
        catch (CryptographicException) { }
        Console.WriteLine("ExecResult=" + result);
        return 0;
    }

    static Aes NewAes()
    {
        var aes = Aes.Create();
        aes.Key = Key;
        aes.IV = new byte[16];
        return aes;
    }

    static string Encrypt(string text)
    {
        using (var aes = NewAes())
        {
            byte[] plain = Encoding.UTF8.GetBytes(text);
            return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length));
        }
    }

    static string Decrypt(string text)
    {
        using (var aes = NewAes())
        {
            byte[] cipher = Convert.FromBase64String(text);
            return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(cipher, 0, cipher.Length));
        }
    }
}
