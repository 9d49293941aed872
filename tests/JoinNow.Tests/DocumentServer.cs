/*
 * Gives the tests the document server's address and store folder, taken from the JOINNOW_SERVER
 * and JOINNOW_STORE environment variables. It reads and writes that store's plain files directly:
 * folders.txt lists folders, settings.txt holds name=0/1 options, and items holds KEY.xml metadata
 * beside KEY.bin content. The static constructor runs before any member is first used, so the
 * client's ServerLocation and DornenoWebLocation settings already point at Url when a test starts.
 * A test creates a folder with NewFolder, saves files into it through the program, then reads them
 * back with Documents or Content.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Microsoft.VisualBasic;

namespace JoinNow.Tests
{
    /// <summary>The document server stand-in that tests/run started, and its store.</summary>
    internal static class DocumentServer
    {
        public static readonly string Url = System.Environment.GetEnvironmentVariable("JOINNOW_SERVER");
        public static readonly string Store = System.Environment.GetEnvironmentVariable("JOINNOW_STORE");

        /// <summary>
        /// Points the client's environment at the stand-in, as the README's settings command does, and
        /// gives its user a language (Mono without a locale has none).
        /// </summary>
        static DocumentServer()
        {
            Interaction.SaveSetting("DornenoDirect", "Config", "ServerLocation", Url);
            Interaction.SaveSetting("DornenoDirect", "Config", "DornenoWebLocation", Url);
            Interaction.SaveSetting("DornenoDirect", "Login", "Language", "EN");
        }

        public static JoinNowEnvironment Environment
        {
            get { return Common.CurrentEnvironment; }
        }

        public static string NewFolder()
        {
            // The "N" format gives 32 hex digits without dashes, so each call yields a new key
            // such as "F" followed by 32 digits.
            string sKey = "F" + Guid.NewGuid().ToString("N");
            // Appending keeps earlier folders. Each line is the key, a space and the name "Test
            // folder".
            File.AppendAllText(Path.Combine(Store, "folders.txt"), sKey + " Test folder" + System.Environment.NewLine);
            return sKey;
        }

        public static void SetOption(string sName, bool bOn)
        {
            string sFile = Path.Combine(Store, "settings.txt");
            // Drops any earlier line for this option so the file ends with one line per name. The
            // "=" in the prefix keeps a longer name that starts with sName from being dropped.
            // Example: "StreamFilesFromSource=0" is replaced by "StreamFilesFromSource=1".
            var lines = File.Exists(sFile) ? File.ReadAllLines(sFile).Where(l => !l.StartsWith(sName + "=")).ToList() : new System.Collections.Generic.List<string>();
            lines.Add(sName + "=" + (bOn ? "1" : "0"));
            File.WriteAllLines(sFile, lines);
        }

        /// <summary>The documents stored under the parent: (key, file name, bytes).</summary>
        public static (string Key, string FileName, byte[] Bytes)[] Documents(string sParentKey)
        {
            string sItems = Path.Combine(Store, "items");
            // Before the first save there is no items folder, and a parent then simply has no
            // documents.
            if (!Directory.Exists(sItems))
            {
                return new (string, string, byte[])[0];
            }
            // Loads every KEY.xml and keeps those whose PARENTKEY equals the key. An item without
            // PARENTKEY reads as null and matches only a null key. Bytes come from the matching
            // KEY.bin, and ReadAllBytes throws when that file is absent.
            return Directory.GetFiles(sItems, "*.xml").Select(XElement.Load)
                .Where(x => (string)x.Element("PARENTKEY") == sParentKey)
                .Select(x => ((string)x.Element("ITEMKEY"), (string)x.Element("FILENAME"), Content((string)x.Element("ITEMKEY"))))
                .ToArray();
        }

        public static byte[] Content(string sKey)
        {
            return File.ReadAllBytes(Path.Combine(Store, "items", sKey + ".bin"));
        }

        public static int DocumentCount()
        {
            string sItems = Path.Combine(Store, "items");
            // Counts every file, both .xml and .bin, so one document adds two. The count is only
            // useful for comparing before and after.
            return Directory.Exists(sItems) ? Directory.GetFiles(sItems).Length : 0;
        }

        public static string TempFile(string sName, byte[] abContent)
        {
            // A fresh folder for each file keeps the given name exactly, and two calls with the
            // same name do not overwrite each other.
            string sPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), sName);
            Directory.CreateDirectory(Path.GetDirectoryName(sPath));
            File.WriteAllBytes(sPath, abContent);
            return sPath;
        }
    }
}
