using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using JoinNow.Tests;

namespace ObreNix.Tests
{
    /// <summary>What the office program does beside the calls: documents in the store, answers to warnings.</summary>
    internal static class OfficeProgram
    {
        /// <summary>Stores a document under the folder as the server keeps it; its key.</summary>
        public static string StoreDocument(string sFolderKey, string sFileName)
        {
            string sKey = Guid.NewGuid().ToString("N").ToUpper();
            Directory.CreateDirectory(Path.Combine(DocumentServer.Store, "items"));
            File.WriteAllText(Path.Combine(DocumentServer.Store, "items", sKey + ".xml"), "<ITEM><ITEMKEY>" + sKey + "</ITEMKEY><PARENTKEY>" + sFolderKey +
                "</PARENTKEY><FILENAME>" + sFileName + "</FILENAME><EXTENSION>" + Path.GetExtension(sFileName) + "</EXTENSION></ITEM>");
            File.WriteAllText(Path.Combine(DocumentServer.Store, "items", sKey + ".bin"), "content of " + sFileName);
            return sKey;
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
