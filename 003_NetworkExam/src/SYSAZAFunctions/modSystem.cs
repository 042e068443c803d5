using System.IO;
using DortaVelCommon;

namespace SYSAZAFunctions
{
    public static class modSystem
    {
        /// <summary>Deletes a folder and everything in it; a missing folder is fine.</summary>
        public static void DeleteFolder(string sPath)
        {
            if (Directory.Exists(sPath))
                Directory.Delete(sPath, true);
        }

        /// <summary>Copies a folder's files and subfolders into another, overwriting; each file copied is logged.</summary>
        public static void CopyFolder(string sSource, string sTarget, LOG oLog)
        {
            Directory.CreateDirectory(sTarget);
            foreach (string sFile in Directory.GetFiles(sSource))
            {
                File.Copy(sFile, Path.Combine(sTarget, Path.GetFileName(sFile)), true);
                oLog.WriteLog("CopyFolder : " + sFile + " to " + sTarget);
            }
            foreach (string sDir in Directory.GetDirectories(sSource))
                CopyFolder(sDir, Path.Combine(sTarget, Path.GetFileName(sDir)), oLog);
        }
    }
}
