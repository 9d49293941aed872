/*
 * Exercises the file transfer over three routes: a plain file share, WebDAV against the server,
 * and SOAP with an unlock code the server refuses. Each test takes its own temporary folder from
 * Host, builds a transfer through the Transfer helper, and checks both the return value and what
 * landed on disk. Tests that expect dialogs run under Host.AnswerMessageBoxes and assert on the
 * texts it collects. Uploads here also write a packed backup, which DownloadOldVersion turns back
 * into the original bytes.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Dorneno;
using Xunit;

namespace TelreNor.Tests
{
    public class FileTransferTests
    {
        private static clsFileTransfer Transfer(clsDDCCommand.DDCFileTransferProtocol protocol, string sServerPath, string sClientPath)
        {
            // Every transfer targets the server from the environment; the WebDAV base is set as
            // well, so one helper serves all three protocols.
            clsFileTransfer oTransfer = new clsFileTransfer(sServerPath, sClientPath, Host.Server, false);
            oTransfer.TransferProtocol = protocol;
            oTransfer.WebDAV = Host.Server + "/webdav/";
            return oTransfer;
        }

        [Fact]
        public void AShareUploadKeepsAPackedBackupAndBothDownloadBack()
        {
            string sFolder = Host.NewFolder();
            string sLocal = Path.Combine(sFolder, "doc.bin"), sShare = Path.Combine(sFolder, "share", "doc.bin");
            // Only the share folder is created here, so a valid backup afterwards shows the upload
            // makes the versions folder itself.
            string sBackup = Path.Combine(sFolder, "share", "versions", "doc.1.ddz");
            Directory.CreateDirectory(Path.GetDirectoryName(sShare));
            byte[] abContent = Host.Bytes(300000);
            File.WriteAllBytes(sLocal, abContent);

            Assert.True(Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap, sShare, sLocal).Upload(sBackup));
            Assert.Equal(abContent, File.ReadAllBytes(sShare));
            Assert.True(DornenoSec.IsValidDzFile(sBackup));

            // The back folder does not exist yet, so a passing download shows the transfer creates
            // the target folder.
            string sBack = Path.Combine(sFolder, "back", "doc.bin"), sOld = Path.Combine(sFolder, "back", "old.bin");
            Assert.True(Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap, sShare, sBack).Download());
            Assert.Equal(abContent, File.ReadAllBytes(sBack));
            // The old version is read from the packed backup, so equal bytes show the backup
            // unpacks to the original content.
            Assert.True(Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap, sBackup, sOld).DownloadOldVersion());
            Assert.Equal(abContent, File.ReadAllBytes(sOld));
            Assert.True(File.GetAttributes(sOld).HasFlag(FileAttributes.ReadOnly));
        }

        [Fact]
        public void AWebDAVUploadKeepsAPackedBackupAndBothDownloadBack()
        {
            string sFolder = Host.NewFolder(), sName = Path.GetFileName(sFolder);
            string sLocal = Path.Combine(sFolder, "doc.bin");
            byte[] abContent = Host.Bytes(70000);
            File.WriteAllBytes(sLocal, abContent);
            // The temp folder's name serves as a unique WebDAV directory, and the space in the
            // file name checks that the server stores the file under that same name.
            string sUrl = Host.Server + "/webdav/" + sName + "/my doc.bin", sBackupUrl = Host.Server + "/webdav/" + sName + "/versions/my doc.1.ddz";

            Assert.True(Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCWebDAV, sUrl, sLocal).Upload(sBackupUrl));
            // The server keeps WebDAV files under its store folder, so the upload is checked on
            // disk rather than through another transfer.
            Assert.Equal(abContent, File.ReadAllBytes(Path.Combine(Host.Store, "webdav", sName, "my doc.bin")));

            string sBack = Path.Combine(sFolder, "back.bin"), sOld = Path.Combine(sFolder, "old.bin");
            Assert.True(Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCWebDAV, sUrl, sBack).Download());
            Assert.Equal(abContent, File.ReadAllBytes(sBack));
            Assert.True(Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCWebDAV, sBackupUrl, sOld).DownloadOldVersion());
            Assert.Equal(abContent, File.ReadAllBytes(sOld));
        }

        /// <summary>The server refuses the unlock code, so every SOAP job stops at the connection, saying so.</summary>
        [Theory]
        [InlineData("download")]
        [InlineData("upload")]
        [InlineData("lock")]
        public void ASoapJobTheServerRefusesTheUnlockCodeEndsInConnectFailed(string sJob)
        {
            string sFolder = Host.NewFolder(), sLocal = Path.Combine(sFolder, "doc.bin");
            // Only the upload needs a local file; download and lock start from an empty folder.
            if (sJob == "upload")
            {
                File.WriteAllBytes(sLocal, Host.Bytes(1000));
            }
            clsFileTransfer oTransfer = Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCSoap, "/DMS/doc.bin", sLocal);
            oTransfer.DDCCommand = new clsDDCCommand { UserName = "alice", ItemKey = "K1" };
            oTransfer.UnlockCode = DornenoSec.DornenoEncrypt("any code");

            object oResult = null;
            // The casts to object let one lambda return either LockFile's string or the bool of
            // the other jobs, and make the check below compare boxed values.
            var texts = Host.AnswerMessageBoxes(DialogResult.OK, () =>
                oResult = sJob == "download" ? oTransfer.Download() : sJob == "upload" ? oTransfer.Upload(string.Empty) : (object)oTransfer.LockFile("alice", "K1", sLocal));

            // Lock reports failure as an empty string, the other two jobs as false.
            Assert.Equal(sJob == "lock" ? (object)string.Empty : false, oResult);
            Assert.StartsWith("Could not connect to the document server at " + Host.Server + "/DDCServer/Service.asmx", Assert.Single(texts));
            // The folder still holds only what the test wrote: the upload's source file, or
            // nothing for download and lock.
            Assert.Equal(sJob == "upload" ? 1 : 0, Directory.GetFiles(sFolder).Length);
        }

        /// <summary>A copy from the share that cannot be written, or a WebDAV PUT the server refuses, fails the job, whatever its backup does.</summary>
        [Fact]
        public void ACopyOrPutThatFailsFailsTheJob()
        {
            string sFolder = Host.NewFolder(), sName = Path.GetFileName(sFolder), sFile = Path.Combine(sFolder, "doc.bin");
            File.WriteAllBytes(sFile, Host.Bytes(1000));
            // The client path sits beneath an existing file, so no folder can be made for it and
            // the copy fails.
            Assert.False(Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap, sFile, Path.Combine(sFile, "back.bin")).Download());

            // A folder placed where the uploaded file would go makes the server refuse the PUT,
            // even though the backup URL is usable.
            Directory.CreateDirectory(Path.Combine(Host.Store, "webdav", sName, "doc.bin"));
            string sUrl = Host.Server + "/webdav/" + sName + "/doc.bin", sBackupUrl = Host.Server + "/webdav/" + sName + "/versions/doc.1.ddz";
            Assert.False(Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCWebDAV, sUrl, sFile).Upload(sBackupUrl));
        }

        [Fact]
        public void AnEmptyFileOnTheShareIsNotFound()
        {
            string sFolder = Host.NewFolder(), sShare = Path.Combine(sFolder, "empty.bin"), sLocal = Path.Combine(sFolder, "local", "empty.bin");
            File.WriteAllBytes(sShare, new byte[0]);

            // Starts true so the assertion below proves the lambda ran and set it.
            bool bDone = true;
            var texts = Host.AnswerMessageBoxes(DialogResult.OK, () => bDone = Transfer(clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap, sShare, sLocal).Download());

            Assert.False(bDone);
            Assert.Equal(new[] { "The file was not found." }, texts);
            Assert.False(File.Exists(sLocal));
        }
    }
}
