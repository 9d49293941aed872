/*
 * Builds page images for scanner tests and prepares the environment they share. The static
 * constructor points two registry settings at the server URL and registers cleanup for every
 * folder NewFolder hands out. SetServerSetting rewrites name=value lines in the server's
 * settings.txt. Page and BarcodePage draw 600 by 800 bitmaps, and Feeder saves a run of them as
 * numbered PNG files in a fresh folder.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using Microsoft.VisualBasic;
using ZXing;
using ZXing.Common;

namespace Scanning.Tests
{
    /// <summary>Pages for the stand-in scanner, and the server stand-in that tests/run started.</summary>
    internal static class TestPages
    {
        public static readonly string Store = Environment.GetEnvironmentVariable("JOINNOW_STORE");
        static readonly System.Collections.Generic.List<string> Folders = new System.Collections.Generic.List<string>();

        static TestPages()
        {
            string sUrl = Environment.GetEnvironmentVariable("JOINNOW_SERVER");
            Interaction.SaveSetting("DornenoDirect", "Config", "ServerLocation", sUrl);
            Interaction.SaveSetting("DornenoDirect", "Config", "DornenoWebLocation", sUrl);
            // Each folder gets its own try, so one folder whose delete throws IOException does not
            // stop the rest from being removed.
            AppDomain.CurrentDomain.ProcessExit += (s, e) => Folders.ForEach(f => { try { Directory.Delete(f, true); } catch (IOException) { } });
        }

        public static string NewFolder()
        {
            string sFolder = Path.Combine(Path.GetTempPath(), "scantest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sFolder);
            Folders.Add(sFolder);
            return sFolder;
        }

        public static void SetServerSetting(string sName, string sValue)
        {
            string sFile = Path.Combine(Store, "settings.txt");
            // Drops every existing line for this name, matching on the name plus '=', so 'ab=1'
            // survives a change to 'a'; with a=1 then b=2 in the file, setting a to 3 leaves b=2
            // then a=3, and a null value only removes the line.
            var lines = File.Exists(sFile) ? File.ReadAllLines(sFile).Where(l => !l.StartsWith(sName + "=")).ToList() : new System.Collections.Generic.List<string>();
            if (sValue != null) lines.Add(sName + "=" + sValue);
            File.WriteAllLines(sFile, lines);
        }

        /// <summary>A text page; a null text gives a blank page with two specks of dust.</summary>
        public static Bitmap Page(string sText)
        {
            Bitmap bmp = new Bitmap(600, 800);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                if (sText == null)
                {
                    g.FillRectangle(Brushes.Black, 100, 100, 2, 2);
                    g.FillRectangle(Brushes.Black, 400, 600, 3, 3);
                }
                else
                {
                    // Rows start at y 60, 120, 180, 240, 300 and 360; 420 fails the bound, so the
                    // text is drawn six times.
                    using (Font f = new Font(FontFamily.GenericSansSerif, 28))
                        for (int y = 60; y < 400; y += 60) g.DrawString(sText, f, Brushes.Black, 40, y);
                }
            }
            return bmp;
        }

        public static Bitmap BarcodePage(string sValue)
        {
            BarcodeWriter writer = new BarcodeWriter { Format = BarcodeFormat.CODE_128, Options = new EncodingOptions { Width = 400, Height = 120, Margin = 10 } };
            // An empty, non-null text skips the specks and draws nothing, so the barcode lands on
            // a plain white page.
            Bitmap bmp = Page("");
            using (Bitmap bc = writer.Write(sValue))
            using (Graphics g = Graphics.FromImage(bmp))
                g.DrawImage(bc, 100, 300);
            return bmp;
        }

        /// <summary>Puts the pages into a new folder as PNG files, in that order.</summary>
        public static string Feeder(params Bitmap[] aPages)
        {
            string sFolder = NewFolder();
            for (int i = 0; i < aPages.Length; i++)
            {
                aPages[i].Save(Path.Combine(sFolder, "p" + i + ".png"), System.Drawing.Imaging.ImageFormat.Png);
                // Each page is disposed once saved, so callers hand the bitmaps over and must not
                // use them afterwards.
                aPages[i].Dispose();
            }
            return sFolder;
        }
    }
}
