using System;
using System.IO;

namespace TelreNor
{
    /// <summary>The temp folder of the library and its fresh temp files.</summary>
    public static class Global
    {
        public static string TempPath
        {
            get
            {
                return Path.GetTempPath();
            }
        }

        /// <summary>A new, empty file in TempPath.</summary>
        public static string GetTempFileName()
        {
            return DornenoTempFile.GetTempFileName(TempPath);
        }
    }
}
