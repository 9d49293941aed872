/*
 * Checks the client's file transfer against the document server. Each test first saves a file
 * through the program into a new folder to obtain a stored document key. It then builds transfer
 * objects for that key to download, upload, lock or retry, and reads the server's stored bytes
 * back to confirm the outcome. Transfer returns a new object on every call, so each step starts
 * from a fresh transfer rather than the one that downloaded.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using EO.WebBrowser;
using Xunit;

namespace JoinNow.Tests
{
    public class FileTransferTests
    {
        /// <summary>Saves one file through the program and returns the new document's key.</summary>
        private static string StoredDocument(byte[] abContent)
        {
            string sFolder = DocumentServer.NewFolder();
            JSObject oEventData = new JSObject();
            oEventData["ItemKey"] = sFolder;
            // SaveAsThePage runs the whole program. OK means the page's save of report.txt was
            // accepted.
            Assert.Equal(DialogResult.OK, ProgramTests.SaveAsThePage(oEventData, DocumentServer.TempFile("report.txt", abContent)));
            // Single also asserts that the new folder holds exactly one document.
            return DocumentServer.Documents(sFolder).Single().Key;
        }

        private static JoinNowFileTransfer Transfer(string sKey)
        {
            // The .txt extension matches the report.txt that StoredDocument saved.
            return new JoinNowFileTransfer(Common.Dorneno2Odma(sKey, Common.ActiveEnvironment, string.Empty, ".txt"), true, Common.CurrentUser, Common.ActiveEnvironment);
        }

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void DownloadChangeUploadAndLockAStoredDocument(bool bStreamed)
        {
            string sKey = StoredDocument(Encoding.UTF8.GetBytes("first version"));
            // The option is written before any transfer is built and runs once off and once on.
            // The finally block turns it off again so later tests see the default.
            DocumentServer.SetOption("StreamFilesFromSource", bStreamed);
            try
            {
                JoinNowFileTransfer oTransfer = Transfer(sKey);
                Assert.Equal((int)Shell.TransferStatus.Success, oTransfer.DownloadFile());
                Assert.Equal("first version", File.ReadAllText(oTransfer.FilePath));

                File.AppendAllText(oTransfer.FilePath, ", changed");
                // A new transfer object uploads, and the assertion after it shows the upload sent
                // the file the first object downloaded and changed.
                Assert.True(Transfer(sKey).UploadFile(false));
                Assert.Equal("first version, changed", Encoding.UTF8.GetString(DocumentServer.Content(sKey)));

                JoinNowFileTransfer oLock = Transfer(sKey);
                Assert.True(oLock.LockFile());
                // The lock owner is recorded as the user and machine name joined by "|", and
                // UnlockFile clears it to an empty string.
                Assert.Equal(Common.CurrentUser + "|" + Environment.MachineName, oLock.LockedBy);
                Assert.True(oLock.UnlockFile());
                Assert.Equal(string.Empty, oLock.LockedBy);
            }
            finally
            {
                DocumentServer.SetOption("StreamFilesFromSource", false);
            }
        }

        [Fact]
        public void AnUploadTheServerHoldsShorterThanTheFileIsSentOnceMore()
        {
            string sKey = StoredDocument(Encoding.UTF8.GetBytes("short"));
            JoinNowFileTransfer oTransfer = Transfer(sKey);
            oTransfer.DownloadFile();
            oTransfer.CreateVersion = true;
            // The file grows once its copy for the first upload is made, so that upload leaves the
            // server holding less than the file.
            oTransfer.OnBeforeFileUploaded += (sender, sCopy) => File.AppendAllText(oTransfer.FilePath, " and longer");

            FileChecksum oFileChecksum = new FileChecksum();
            // UploadAndValidateChecksum returns a thread, and Join waits for it so the assertions
            // see the finished upload.
            oFileChecksum.UploadAndValidateChecksum(oTransfer).Join();

            // No failed uploads and the longer content mean the mismatch was caught and the file
            // was sent again.
            Assert.Equal(0, oFileChecksum.FailedFileUploadCount);
            Assert.Equal("short and longer", Encoding.UTF8.GetString(DocumentServer.Content(sKey)));
        }

        [Fact]
        public void AnUploadRetriedAfterAFailedAttemptIsStored()
        {
            string sKey = StoredDocument(Encoding.UTF8.GetBytes("first version"));
            JoinNowFileTransfer oTransfer = Transfer(sKey);
            oTransfer.DownloadFile();
            File.AppendAllText(oTransfer.FilePath, ", changed");
            bool bFail = true;
            // The handler throws only on its first call: the first UploadFileInternally returns
            // false, and the second finds bFail false and stores the change.
            oTransfer.OnBeforeFileUploaded += (sender, sCopy) => { if (bFail) { bFail = false; throw new IOException("disk full"); } };

            Assert.False(oTransfer.UploadFileInternally());
            Assert.True(oTransfer.UploadFileInternally());
            Assert.Equal("first version, changed", Encoding.UTF8.GetString(DocumentServer.Content(sKey)));
        }
    }
}
