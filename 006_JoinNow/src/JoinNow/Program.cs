/*
 * Standalone entry point that runs the shared frmMain as the main window, with an unknown
 * application type, OutlookAttachment mode and the command-line arguments as selected files.
 */
using System;
using System.Windows.Forms;
using JoinNow.Entities;

namespace JoinNow
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            var oFrmMain = frmMain.Instance;
            oFrmMain.CurrentApplicationType = JoinNowAppType.Unknown;
            oFrmMain.Appmode = JoinNowAppMode.OutlookAttachment;
            // Each argument becomes one file entry that holds only its full path.
            foreach (string sArg in args)
                oFrmMain.SelectedFiles.Add(new JoinNowFileMetaData() { FullFilePath = sArg });

            Application.Run(oFrmMain);
        }
    }
}
