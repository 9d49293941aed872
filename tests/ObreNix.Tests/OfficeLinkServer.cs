using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using JoinNow;
using Microsoft.VisualBasic;

namespace ObreNix.Tests
{
    /// <summary>The document server stand-in that tests/run started, its store, and the user's settings for it.</summary>
    internal static class OfficeLinkServer
    {
        public static readonly string Url = System.Environment.GetEnvironmentVariable("JOINNOW_SERVER");
        public static readonly string Store = System.Environment.GetEnvironmentVariable("JOINNOW_STORE");

        /// <summary>Points the client's environment at the stand-in and gives its user a language.</summary>
        static OfficeLinkServer()
        {
            Interaction.SaveSetting("DornenoDirect", "Config", "ServerLocation", Url);
            Interaction.SaveSetting("DornenoDirect", "Config", "DornenoWebLocation", Url);
            Interaction.SaveSetting("DornenoDirect", "Login", "Language", "EN");
        }

        public static JoinNowEnvironment Environment
        {
            get { return Common.CurrentEnvironment; }
        }

        public static void SetOption(string sName, bool bOn)
        {
            string sFile = Path.Combine(Store, "settings.txt");
            var lines = File.Exists(sFile) ? File.ReadAllLines(sFile).Where(l => !l.StartsWith(sName + "=")).ToList() : new System.Collections.Generic.List<string>();
            lines.Add(sName + "=" + (bOn ? "1" : "0"));
            File.WriteAllLines(sFile, lines);
        }

        /// <summary>Stores a document under the folder as the server keeps it; its key.</summary>
        public static string StoreDocument(string sFolderKey, string sFileName)
        {
            string sKey = Guid.NewGuid().ToString("N").ToUpper();
            Directory.CreateDirectory(Path.Combine(Store, "items"));
            File.WriteAllText(Path.Combine(Store, "items", sKey + ".xml"), "<ITEM><ITEMKEY>" + sKey + "</ITEMKEY><PARENTKEY>" + sFolderKey +
                "</PARENTKEY><FILENAME>" + sFileName + "</FILENAME><EXTENSION>" + Path.GetExtension(sFileName) + "</EXTENSION></ITEM>");
            File.WriteAllText(Path.Combine(Store, "items", sKey + ".bin"), "content of " + sFileName);
            return sKey;
        }

        public static int StoreFileCount()
        {
            string sItems = Path.Combine(Store, "items");
            return Directory.Exists(sItems) ? Directory.GetFiles(sItems).Length : 0;
        }

        /// <summary>
        /// Runs the calls on a thread of their own, as an office program does, closing each warning box
        /// ("Dorneno Document") that shows; the number of boxes closed.
        /// </summary>
        public static int RunClosingWarnings(Action aCalls)
        {
            int iBoxes = 0;
            Exception oError = null;
            Thread oThread = new Thread(() =>
            {
                using (System.Windows.Forms.Timer oTimer = new System.Windows.Forms.Timer { Interval = 200 })
                {
                    oTimer.Tick += (sender, e) =>
                    {
                        foreach (Form oBox in Application.OpenForms.Cast<Form>().Where(f => f.Text == "Dorneno Document").ToArray())
                        {
                            iBoxes++;
                            oBox.Close();
                        }
                    };
                    oTimer.Start();
                    try
                    {
                        aCalls();
                    }
                    catch (Exception ex)
                    {
                        oError = ex;
                    }
                }
            });
            oThread.SetApartmentState(ApartmentState.STA);
            oThread.Start();
            Xunit.Assert.True(oThread.Join(TimeSpan.FromSeconds(120)), "the calls did not end");
            Xunit.Assert.Null(oError);
            return iBoxes;
        }
    }
}
