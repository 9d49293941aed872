using System;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using EO.WebBrowser;
using Xunit;

namespace JoinNow.Tests
{
    public class ProgramTests
    {
        /// <summary>
        /// Runs Program.Main with the arguments; once the main form shows, hands it to onShown, which
        /// must end with the form closed. Returns the form.
        /// </summary>
        internal static frmMain StartProgram(Action<frmMain> onShown, params string[] asArgs)
        {
            frmMain oForm = null;
            Exception oError = null;
            Thread oThread = new Thread(() =>
            {
                try
                {
                    Application.Idle += OnIdle;
                    typeof(frmMain).Assembly.EntryPoint.Invoke(null, new object[] { asArgs });
                }
                catch (Exception ex)
                {
                    oError = ex;
                }
            });

            void OnIdle(object sender, EventArgs e)
            {
                Application.Idle -= OnIdle;
                oForm = frmMain.Instance;
                onShown(oForm);
            }

            oThread.SetApartmentState(ApartmentState.STA);
            oThread.Start();
            Assert.True(oThread.Join(TimeSpan.FromSeconds(120)), "the main form did not close");
            Assert.Null(oError);
            return oForm;
        }

        /// <summary>Starts JoinNow with the files and reports a save as the web page does, with the given event data.</summary>
        internal static DialogResult SaveAsThePage(JSObject oEventData, params string[] asFiles)
        {
            return StartProgram(oForm => oForm.Controls.OfType<EO.WinForm.WebControl>().Single().WebView.InvokeJSExtensionFunction(frmMain.JSSAVE, oEventData), asFiles).DialogResult;
        }

        [Fact]
        public void StartWithFilesOpensTheMainFormHoldingThemAsSelectedFiles()
        {
            string[] asSelected = null;
            StartProgram(oForm => { asSelected = oForm.SelectedFiles.Select(f => f.FullFilePath).ToArray(); oForm.Close(); }, "a.txt", "b.pdf");
            Assert.Equal(new[] { "a.txt", "b.pdf" }, asSelected);

            StartProgram(oForm => { asSelected = oForm.SelectedFiles.Select(f => f.FullFilePath).ToArray(); oForm.Close(); });
            Assert.Empty(asSelected);
        }
    }
}
