/*
 * Tests AlteTix start-up scanning against a simulated feeder, whose pages are set through the
 * TWAINDOTNET_PAGES variable, and the blank-page thresholds it reads from a server. AnswerLogins
 * fills in login dialogs and dismisses message boxes from a WinForms timer while the action runs
 * on the test thread, so a login sequence can run without a person. Batches takes a snapshot of
 * the .tif files in a folder, so a test can compare before and after and single out the batch it
 * produced.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using DornenoScanning;
using JoinNow;
using Xunit;

namespace Scanning.Tests
{
    public class AlteTixTests
    {
        static string[] Batches(string sFolder)
        {
            // A folder that does not exist yet counts as empty, so the snapshot can be taken
            // before the first scan.
            return Directory.Exists(sFolder) ? Directory.GetFiles(sFolder, "*.tif") : new string[0];
        }

        /// <summary>
        /// Runs the action and answers its login dialogs in turn ("user|password", null cancels) and
        /// the message boxes they show; returns the texts of the message boxes.
        /// </summary>
        static List<string> AnswerLogins(Queue<string> logins, Action action)
        {
            List<string> texts = new List<string>();
            // A message box can stay open over several ticks, so it is remembered here to record
            // its text only once.
            HashSet<Form> answered = new HashSet<Form>();
            // A Forms timer ticks on this thread's message loop, which the modal dialogs inside
            // the action keep pumping, so the handler runs while action() is still blocked.
            using (Timer timer = new Timer { Interval = 200 })
            {
                timer.Tick += (sender, e) =>
                {
                    // A snapshot list is needed because closing forms changes
                    // Application.OpenForms during the loop.
                    foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Visible && !answered.Contains(f)).ToList())
                    {
                        if (form.GetType().Name == "MessageBoxForm")
                        {
                            answered.Add(form);
                            // The message text is read from a non-public instance field named
                            // msgbox_text.
                            texts.Add((string)form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form));
                            form.DialogResult = DialogResult.OK;
                        }
                        else if (form is frmLogin && !Application.OpenForms.Cast<Form>().Any(f => f.GetType().Name == "MessageBoxForm" && f.Visible && !answered.Contains(f)) && logins.Count > 0)
                        {
                            string sLogin = logins.Dequeue();
                            if (sLogin == null)
                            {
                                form.DialogResult = DialogResult.Cancel;
                                continue;
                            }
                            // The first two text boxes in control order take the user and the
                            // password; "anna|wrong" fills in "anna" and "wrong".
                            TextBox[] boxes = form.Controls.OfType<TextBox>().ToArray();
                            boxes[0].Text = sLogin.Split('|')[0];
                            boxes[1].Text = sLogin.Split('|')[1];
                            // Posted: the box the click may show must not block this tick.
                            form.BeginInvoke(new Action(((Button)form.AcceptButton).PerformClick));
                        }
                    }
                };
                timer.Start();
                action();
            }
            return texts;
        }

        [Fact]
        public void InitScansTheFeederWithoutBlankPagesIntoTheUsersFolderOnlyAfterALoginUnlessHidden()
        {
            // Three feeder pages, with a blank page between "one" and "two".
            Environment.SetEnvironmentVariable("TWAINDOTNET_PAGES", TestPages.Feeder(TestPages.Page("one"), TestPages.Page(null), TestPages.Page("two")));
            string sRoot = Path.Combine(Path.GetTempPath(), "AlteTixScanSource");
            string sUserFolder = Path.Combine(sRoot, "anna");
            string[] asBefore = Batches(sUserFolder).Concat(Batches(sRoot)).ToArray();

            Common.CurrentEnvironment.User = null;
            // A wrong password and then a cancel must give exactly one error text, leave no user
            // signed in and put no batch in the user's folder.
            List<string> texts = AnswerLogins(new Queue<string>(new[] { "anna|wrong", null }), () => new global::AlteTix.AlteTix().init(false));
            Assert.Equal(new[] { Common.LoadString("wrongusernameorpassword") }, texts);
            Assert.Null(Common.CurrentEnvironment.User);
            Assert.Empty(Batches(sUserFolder).Except(asBefore));

            // A hidden start needs no login, writes to the root folder and keeps all three pages,
            // the blank one included.
            new global::AlteTix.AlteTix().init(true);
            string sHidden = Assert.Single(Batches(sRoot).Except(asBefore));
            using (Bitmap bmp = new Bitmap(sHidden))
                Assert.Equal(3, bmp.GetFrameCount(FrameDimension.Page));

            // A wrong password and then the right one give a two-page batch in the user's folder,
            // because the blank page is dropped.
            AnswerLogins(new Queue<string>(new[] { "anna|wrong", "anna|welcome1" }), () => new global::AlteTix.AlteTix().init(false));
            string sBatch = Assert.Single(Batches(sUserFolder).Except(asBefore));
            using (Bitmap bmp = new Bitmap(sBatch))
                Assert.Equal(2, bmp.GetFrameCount(FrameDimension.Page));
            // Both batches are deleted so the next run's snapshot matches this one.
            File.Delete(sBatch);
            File.Delete(sHidden);
        }

        [Fact]
        public void BlankPageThresholdsComeFromTheServerElse100()
        {
            Upload.ServerLocation = Environment.GetEnvironmentVariable("JOINNOW_SERVER");
            var app = new global::AlteTix.AlteTix();
            try
            {
                // With both settings present on the server, each getter returns its own value.
                TestPages.SetServerSetting("BlankPageComplexity", "37");
                TestPages.SetServerSetting("BlankPageComplexityColor", "55");
                Assert.Equal(37, app.GetBlankPageComplexity());
                Assert.Equal(55, app.GetBlankPageComplexityColor());
            }
            finally
            {
                // After the settings are cleared, both getters are expected to fall back to 100.
                TestPages.SetServerSetting("BlankPageComplexity", null);
                TestPages.SetServerSetting("BlankPageComplexityColor", null);
            }
            Assert.Equal(100, app.GetBlankPageComplexity());
            // An address where no server answers must also give 100.
            Upload.ServerLocation = "http://127.0.0.1:9/nothing";
            Assert.Equal(100, app.GetBlankPageComplexityColor());
        }
    }
}
