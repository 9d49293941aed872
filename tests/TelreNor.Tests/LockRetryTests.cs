/*
 * Drives two refused unlocks and a retry pass for one blob key, then reads the registry list to
 * find the entry unchanged; the finally block removes it so later runs start clean.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Dorneno;
using Xunit;

namespace TelreNor.Tests
{
    public class LockRetryTests
    {
        /// <summary>
        /// An unlock is kept in the user's registry list before the server is asked; with the unlock
        /// code refused, neither the unlock nor the retries release it.
        /// </summary>
        [Fact]
        public void AnUnlockStaysInTheRetryListWhileTheServerRefusesTheUnlockCode()
        {
            // A fresh key per run keeps the lookup below from matching entries left by other runs.
            string sKey = "K" + Guid.NewGuid().ToString("N");
            clsFileTransfer oTransfer = new clsFileTransfer(string.Empty, string.Empty, Host.Server, false);
            oTransfer.UnlockCode = DornenoSec.DornenoEncrypt("any code");
            try
            {
                var texts = Host.AnswerMessageBoxes(DialogResult.OK, () =>
                {
                    Assert.False(oTransfer.UnlockFile("alice", sKey, "/no/such/file.doc"));
                    Assert.False(oTransfer.UnlockFile("alice", sKey, "/no/such/file.doc"));
                });
                // Two refusals give two message boxes, yet the list below holds a single entry for
                // the key.
                Assert.Equal(2, texts.Count);

                clsFileTransfer.RetryUnlockFiles();

                RegLock rl = Assert.Single(RegLock.GetListFromRegistry().Where(l => l.BlobKey == sKey));
                Assert.Equal("alice", rl.UserName);
                // The stored URL is the SOAP service address built from the server URL, not the
                // bare server.
                Assert.Equal(Host.Server + "/DDCServer/Service.asmx", rl.ServerUrl);
                Assert.Equal(oTransfer.UnlockCode, rl.UnlockCode);
            }
            finally
            {
                new RegLock { UserName = "alice", BlobKey = sKey }.RemoveFromRegistry();
            }
        }
    }
}
