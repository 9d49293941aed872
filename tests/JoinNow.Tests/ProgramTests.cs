using System;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace JoinNow.Tests
{
    public class ProgramTests
    {
        /// <summary>Runs Program.Main with the arguments and returns the paths the main form holds once it shows.</summary>
        internal static string[] StartProgram(params string[] asArgs)
        {
            string[] asSelected = null;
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
                finally
                {
                    Application.Idle -= OnIdle;
                }
            });

            void OnIdle(object sender, EventArgs e)
            {
                Application.Idle -= OnIdle;
                asSelected = frmMain.Instance.SelectedFiles.Select(f => f.FullFilePath).ToArray();
                frmMain.Instance.Close();
            }

            oThread.SetApartmentState(ApartmentState.STA);
            oThread.Start();
            Assert.True(oThread.Join(TimeSpan.FromSeconds(60)), "the main form did not close");
            Assert.Null(oError);
            return asSelected;
        }

        [Fact]
        public void StartWithFilesOpensTheMainFormHoldingThemAsSelectedFiles()
        {
            Assert.Equal(new[] { "a.txt", "b.pdf" }, StartProgram("a.txt", "b.pdf"));
            Assert.Empty(StartProgram());
        }
    }
}
