/*
 * Sets up an edit whose local copy is a chosen number of seconds newer than the server time and
 * runs a share download under different offsets and answers. With no offset set, a 200-second lead
 * is overwritten silently. With the offset at 100 the user is asked, and a Yes keeps the local
 * copy after backing it up. A backup that cannot be written keeps the copy without asking.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace TelreNor.Tests
{
    /// <summary>An edit whose local copy is newer than the server's time: overwrite, or ask and back up.</summary>
    public class VersionRulesTests
    {
        /// <summary>A share copy with the server time an hour ago, and a local copy iSecondsNewer newer than it.</summary>
        private static clsFileTransfer EditOfNewerLocalCopy(int iSecondsNewer, out string sShare, out string sLocal)
        {
            string sFolder = Host.NewFolder();
            sShare = Path.Combine(sFolder, "server.txt");
            sLocal = Path.Combine(sFolder, "local", "report.txt");
            Directory.CreateDirectory(Path.GetDirectoryName(sLocal));
            File.WriteAllText(sShare, "server version");
            File.WriteAllText(sLocal, "local edit");
            DateTime serverTime = DateTime.Now.AddHours(-1);
            File.SetLastWriteTime(sLocal, serverTime.AddSeconds(iSecondsNewer));

            clsFileTransfer oTransfer = new clsFileTransfer(sShare, sLocal, Host.Server, false);
            oTransfer.TransferProtocol = clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap;
            // ServerTime is written as colon-separated parts without zero padding, the form the
            // command carries it in.
            oTransfer.DDCCommand = new clsDDCCommand
            {
                CommandType = clsDDCCommand.DDCCommandType.TYPE_EDIT,
                LocalPath = sLocal,
                ServerTime = serverTime.ToString("yyyy:M:d:H:m:s")
            };
            return oTransfer;
        }

        [Fact]
        public void ALocalCopyNewerWithinTheDefaultOffsetIsOverwrittenUnasked()
        {
            clsFileTransfer oTransfer = EditOfNewerLocalCopy(200, out string sShare, out string sLocal);

            var texts = Host.AnswerMessageBoxes(DialogResult.No, () => Assert.True(oTransfer.Download()));

            // No message means the user was never asked, so the No answer never came into play.
            Assert.Empty(texts);
            Assert.Equal("server version", File.ReadAllText(sLocal));
            // A single file in the local folder means no backup was written beside the copy.
            Assert.Single(Directory.GetFiles(Path.GetDirectoryName(sLocal)));
        }

        [Fact]
        public void ALocalCopyNewerThanTheSetOffsetIsBackedUpAndKeptWhenTheUserSaysSo()
        {
            clsFileTransfer oTransfer = EditOfNewerLocalCopy(200, out string sShare, out string sLocal);

            // A 200-second lead exceeds the offset of 100, so the user is asked, and Yes keeps the
            // local edit.
            var texts = Host.AnswerMessageBoxes(DialogResult.Yes, () => Host.WithSetting("DDCVersionCompareOffset", 100, () => oTransfer.Download()));

            Assert.StartsWith("Your copy of report.txt is newer", Assert.Single(texts));
            Assert.Equal("local edit", File.ReadAllText(sLocal));
            string sBackup = oTransfer.DDCCommand.LocalBackupPath;
            Assert.Matches(@"BACKUP\d+_report\.txt$", sBackup);
            Assert.Equal("local edit", File.ReadAllText(sBackup));
        }

        [Fact]
        public void ALocalCopyNewerThanTheSetOffsetIsKeptWhenItsBackupFails()
        {
            clsFileTransfer oTransfer = EditOfNewerLocalCopy(200, out string sShare, out string sLocal);
            // The backup path points into a folder that does not exist, so writing the backup
            // fails.
            oTransfer.DDCCommand.LocalBackupPath = Path.Combine(Path.GetDirectoryName(sLocal), "missing", "report.txt");

            var texts = Host.AnswerMessageBoxes(DialogResult.No, () => Host.WithSetting("DDCVersionCompareOffset", 100, () => oTransfer.Download()));

            // No message: once the backup fails, the copy is kept without the question being put.
            Assert.Empty(texts);
            Assert.Equal("local edit", File.ReadAllText(sLocal));
        }
    }
}
