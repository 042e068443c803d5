using System.Security.Cryptography;
using System.Text;

namespace CSFAPPLib
{
    public class clsHMAC
    {
        /// <summary>The HMAC-SHA256 of a UTF-8 message with a UTF-8 key, as lowercase hex.</summary>
        public string GetHMACwithSHA256(string sKey, string sMessage)
        {
            using (HMACSHA256 hmac = new HMACSHA256(Encoding.UTF8.GetBytes(sKey ?? "")))
            {
                StringBuilder sb = new StringBuilder();
                foreach (byte b in hmac.ComputeHash(Encoding.UTF8.GetBytes(sMessage ?? "")))
                    sb.Append(b.ToString("x2"));
                return sb.ToString();
            }
        }
    }
}
