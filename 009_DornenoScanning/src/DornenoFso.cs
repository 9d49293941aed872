using System;
using System.Diagnostics;
using System.IO;

namespace Dorneno.Scanning
{
    /// <summary>
    /// File system helpers that trace a failure and return an empty answer instead of throwing.
    /// </summary>
    public static class DornenoFso
    {
        /// <summary>
        /// Removes surrounding blanks and a trailing path separator; null gives an empty string.
        /// </summary>
        public static string TrimPath(string sPath)
        {
            if (sPath == null)
            {
                return string.Empty;
            }
            sPath = sPath.Trim();
            if (sPath.Length > 1 && (sPath.EndsWith("\\") || sPath.EndsWith("/")))
            {
                sPath = sPath.Substring(0, sPath.Length - 1);
            }
            return sPath;
        }

        public static bool DirectoryExists(string sDirectory)
        {
            return sDirectory.Length > 0 && Directory.Exists(sDirectory);
        }

        public static string[] GetFiles(string sDirectory, string sPattern)
        {
            try
            {
                return Directory.GetFiles(sDirectory, sPattern);
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return null;
        }

        public static string[] GetDirectories(string sDirectory, bool bRecursive)
        {
            try
            {
                return Directory.GetDirectories(sDirectory, "*", bRecursive ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly);
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return null;
        }
    }
}
