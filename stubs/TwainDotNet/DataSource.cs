// Plain stand-in for TwainDotNet and the TWAIN data source manager it loads. No scanner is attached
// to this machine: the one data source "scans" the image files of the folder named by the
// environment variable TWAINDOTNET_PAGES, one page a file, in name order. It shows no dialog.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;

namespace TwainDotNet
{
    public static class DSM
    {
        public static bool Initialized { get; private set; }

        /// <summary>Loads the data source manager (here there is none to load).</summary>
        public static void Initialize()
        {
            Initialized = true;
        }

        /// <summary>The default data source; throws when Initialize was not called.</summary>
        public static DataSource OpenDefaultSource()
        {
            if (!Initialized) throw new InvalidOperationException("The TWAIN data source manager is not loaded.");
            return new DataSource(Environment.GetEnvironmentVariable("TWAINDOTNET_PAGES"));
        }
    }

    public class DataSource : IDisposable
    {
        private readonly string m_sFolder;

        internal DataSource(string sFolder)
        {
            m_sFolder = sFolder;
        }

        public string Name { get { return "Folder scanner " + m_sFolder; } }

        /// <summary>The pages in the feeder; none when the folder is not set or missing.</summary>
        public IEnumerable<Bitmap> Acquire(bool bShowUI)
        {
            if (string.IsNullOrEmpty(m_sFolder) || !Directory.Exists(m_sFolder)) yield break;
            string[] asFiles = Directory.GetFiles(m_sFolder);
            Array.Sort(asFiles, StringComparer.Ordinal);
            foreach (string sFile in asFiles)
            {
                Bitmap bmp;
                try { bmp = new Bitmap(sFile); }
                catch (ArgumentException) { continue; } // not an image
                yield return bmp;
            }
        }

        public void Dispose() { }
    }
}
