/*
 * Drives the mail integration through the program's main form. Each test runs the host's call on
 * its own STA thread, and an Application.Idle handler plays the web page by invoking a JS
 * extension function (save, select or cancel) with chosen arguments on the form's single web
 * control. Mail items are built from a small ITEM metadata document. Their save events write known
 * text to disk and their delete event records the subject, so the server's store and the deletion
 * list can be checked afterwards. Deletions may arrive after the call returns, so WaitFor polls
 * for them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using EO.WebBrowser;
using Xunit;

namespace JoinNow.Tests
{
    public class GroupwiseTests
    {
        /// <summary>
        /// Runs the host's call on a thread of its own; once the main form shows, the page's part
        /// calls the function with the arguments, as the JOIN page does.
        /// </summary>
        private static void AsTheHost(Action call, string sFunction, params object[] aoArgs)
        {
            Exception oError = null;
            Thread oThread = new Thread(() =>
            {
                // Application.Idle is raised per thread, so the handler is added on the thread
                // whose message loop the call runs and fires once the main form is up.
                Application.Idle += OnIdle;
                // An exception on this thread would not fail the test, so it is kept and asserted
                // null on the test thread.
                try { call(); } catch (Exception ex) { oError = ex; }
            });

            void OnIdle(object sender, EventArgs e)
            {
                // Idle fires each time the message queue empties. Unsubscribing first makes the
                // page's function run only once.
                Application.Idle -= OnIdle;
                frmMain.Instance.Controls.OfType<EO.WinForm.WebControl>().Single().WebView.InvokeJSExtensionFunction(sFunction, aoArgs);
            }

            // The form and its web control run on this thread, and Windows Forms needs a
            // single-threaded apartment.
            oThread.SetApartmentState(ApartmentState.STA);
            oThread.Start();
            // A form that never closes fails the test after 120 seconds instead of hanging it.
            Assert.True(oThread.Join(TimeSpan.FromSeconds(120)), "the main form did not close");
            Assert.Null(oError);
        }

        private static DialogResult SaveInDorneno(List<GroupwiseItem> lstItems, string sFunction, JSObject oChoice)
        {
            // None remains only if the call throws, and AsTheHost then fails on the captured
            // error.
            DialogResult eResult = DialogResult.None;
            AsTheHost(() =>
            {
                GroupwiseItemProcessor oProcessor = new GroupwiseItemProcessor { JoinNowForm = frmMain.Instance };
                oProcessor.SaveInDorneno(lstItems);
                // Read after SaveInDorneno returns, that is once the form has closed with the
                // page's answer.
                eResult = oProcessor.JoinNowForm.DialogResult;
            }, sFunction, oChoice);
            return eResult;
        }

        private static JSObject Choice(string sFolder, bool bAttachments, bool bDelete)
        {
            JSObject oChoice = new JSObject();
            oChoice["ItemKey"] = sFolder;
            oChoice["SaveAttachments"] = bAttachments;
            oChoice["DeleteEmail"] = bDelete;
            return oChoice;
        }

        /// <summary>A mail item whose events write "mail SUBJECT" and each attachment's name as its text.</summary>
        private static GroupwiseItem Item(string sSubject, List<string> lstDeleted, params string[] asAttachments)
        {
            XmlDocument xmlMetadata = new XmlDocument();
            xmlMetadata.LoadXml("<ITEM><SUBJECT1>" + sSubject + "</SUBJECT1><EMAIL1>a@example.org</EMAIL1><EMAIL2>b@example.org</EMAIL2><RECEIVED_DATE>2026-03-02 09:15</RECEIVED_DATE></ITEM>");
            GroupwiseItem oItem = new GroupwiseItem { ItemMetadata = xmlMetadata };
            // Each attachment's number is its index in asAttachments, and the SaveAttachment
            // handler uses that number to look up the name again.
            oItem.Attachments.AddRange(asAttachments.Select((s, i) => new Attachment { AttachmentNumber = i, AttachmentName = s }));
            oItem.SaveMailItem += (sender, e) => File.WriteAllText(((ProcessEventArgs)e).FilePath, "mail " + oItem.Subject);
            oItem.SaveAttachment += (sender, e) =>
            {
                ProcessEventArgs oArgs = (ProcessEventArgs)e;
                // FilePath arrives as a folder. The handler adds the attachment's name, writes the
                // file there and leaves the full path in the arguments.
                oArgs.FilePath = Path.Combine(oArgs.FilePath, asAttachments[oArgs.AttachmentNo]);
                File.WriteAllText(oArgs.FilePath, asAttachments[oArgs.AttachmentNo]);
            };
            // The deletion event may be raised on another thread, so the list is changed and read
            // under the same lock.
            oItem.DeleteMailItem += (sender, e) => { lock (lstDeleted) { lstDeleted.Add(oItem.Subject); } };
            return oItem;
        }

        private static void WaitFor(Func<bool> done)
        {
            // Polls up to 600 times 100 ms, about 60 seconds. On timeout it returns quietly and
            // the assertions that follow fail.
            for (int i = 0; i < 600 && !done(); i++)
            {
                Thread.Sleep(100);
            }
        }

        [Fact]
        public void MailMetadataGivesTheCopyAddressFromItsOwnTag()
        {
            XmlDocument xmlMetadata = new XmlDocument();
            xmlMetadata.LoadXml("<ITEM><SUBJECT1>Figures</SUBJECT1><EMAIL1>a@example.org</EMAIL1><EMAIL2>b@example.org</EMAIL2><EMAIL3>c@example.org</EMAIL3><RECEIVED_DATE>2026-03-02 09:15</RECEIVED_DATE></ITEM>");
            GroupwiseItem oItem = new GroupwiseItem { ItemMetadata = xmlMetadata };
            // EMAIL2 gives the To address and EMAIL3 the copy address. EMAIL1 feeds neither.
            Assert.Equal("b@example.org", oItem.ToEmail);
            Assert.Equal("c@example.org", oItem.CCEmail);
        }

        [Fact]
        public void SaveInDornenoFilesEachMailWithItsAttachmentsAndRaisesTheDeletion()
        {
            string sFolder = DocumentServer.NewFolder();
            string sName = Guid.NewGuid().ToString("N");
            List<string> lstDeleted = new List<string>();
            // GUID-based names make the attachment texts unique to this run. The second mail has
            // no attachments.
            var lstItems = new List<GroupwiseItem> { Item("Figures", lstDeleted, sName + ".csv", sName + ".txt"), Item("Lunch", lstDeleted) };

            Assert.Equal(DialogResult.OK, SaveInDorneno(lstItems, frmMain.JSSAVE, Choice(sFolder, true, true)));
            // One deletion is expected for each of the two mails, since DeleteEmail was chosen.
            WaitFor(() => { lock (lstDeleted) { return lstDeleted.Count == 2; } });

            var documents = DocumentServer.Documents(sFolder);
            Assert.Equal(new[] { "mail Figures", "mail Lunch" }, documents.Where(d => d.FileName.EndsWith(".eml")).Select(d => Encoding.UTF8.GetString(d.Bytes)).OrderBy(s => s));
            Assert.Equal(new[] { sName + ".csv", sName + ".txt" }, documents.Where(d => !d.FileName.EndsWith(".eml")).Select(d => Encoding.UTF8.GetString(d.Bytes)).OrderBy(s => s));
            // Two .eml documents plus the two attachments of the first mail make four.
            Assert.Equal(4, documents.Length);
            Assert.Equal(new[] { "Figures", "Lunch" }, lstDeleted.OrderBy(s => s));
        }

        [Fact]
        public void AddAttachmentsReturnsTheStoredDocumentsAsLocalFilesUnderTheirNames()
        {
            string sFolder = DocumentServer.NewFolder();
            string sName = Guid.NewGuid().ToString("N");
            // Two plain files are stored with no mail involved, so there are documents to pick
            // back.
            Assert.Equal(DialogResult.OK, ProgramTests.SaveAsThePage(Choice(sFolder, false, false), DocumentServer.TempFile(sName + ".txt", Encoding.UTF8.GetBytes("text")), DocumentServer.TempFile(sName + ".csv", Encoding.UTF8.GetBytes("1;2"))));
            JSObject[] aoPicked = DocumentServer.Documents(sFolder).Select(d =>
            {
                JSObject oBlob = new JSObject();
                oBlob["FileKey"] = d.Key;
                oBlob["FileName"] = d.FileName;
                oBlob["Extension"] = Path.GetExtension(d.FileName);
                oBlob["Selected"] = true;
                return oBlob;
            }).OrderBy(o => (string)o["FileName"]).ToArray();

            string sPaths = null;
            AsTheHost(() => sPaths = new GroupwiseItem { JoinNowForm = frmMain.Instance }.AddAttachments(), frmMain.JSSELECT, aoPicked);

            string[] asPaths = sPaths.Split('|');
            // The paths are joined by '|' with a trailing separator, which gives the last, empty
            // element.
            Assert.Equal(new[] { sName + ".csv", sName + ".txt", "" }, asPaths.Select(Path.GetFileName));
            Assert.Equal(new[] { "1;2", "text" }, asPaths.Take(2).Select(File.ReadAllText));
        }

        [Fact]
        public void ACancelledPageOrAnEmptyListFilesNothing()
        {
            string sFolder = DocumentServer.NewFolder();
            List<string> lstDeleted = new List<string>();
            GroupwiseItem oItem = Item("Not filed", lstDeleted, Guid.NewGuid().ToString("N") + ".txt");
            // A second save handler also writes into the list, so any save of the mail, not just a
            // deletion, would leave it non-empty.
            oItem.SaveMailItem += (sender, e) => lstDeleted.Add("saved");

            // The cancel function gets null arguments and must close the form with Cancel.
            Assert.Equal(DialogResult.Cancel, SaveInDorneno(new List<GroupwiseItem> { oItem }, frmMain.JSCANCEL, null));
            Assert.Equal(DialogResult.OK, SaveInDorneno(new List<GroupwiseItem>(), frmMain.JSSAVE, Choice(sFolder, true, true)));
            // Gives any background save or deletion a second to show up before asserting that none
            // happened.
            Thread.Sleep(1000);

            Assert.Empty(lstDeleted);
            Assert.Empty(DocumentServer.Documents(sFolder));
        }

        [Fact]
        public void AClosedDialogHandsNoMailItemsOnToTheNextSave()
        {
            string sFolder = DocumentServer.NewFolder();
            // An empty save first, then a plain file save into the same folder must store that
            // file alone, with no mail item from the earlier dialog.
            Assert.Equal(DialogResult.OK, SaveInDorneno(new List<GroupwiseItem>(), frmMain.JSSAVE, Choice(sFolder, false, false)));

            Assert.Equal(DialogResult.OK, ProgramTests.SaveAsThePage(Choice(sFolder, false, false), DocumentServer.TempFile("after.txt", Encoding.UTF8.GetBytes("after"))));
            Assert.Equal("after.txt", DocumentServer.Documents(sFolder).Single().FileName);
        }
    }
}
