/*
 * Saves files through the whole program as the web page would, with the event data's ItemKey
 * naming the target folder, then reads the store back to check what was or was not written.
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
    public class SaveTests
    {
        private static JSObject SaveInto(string sFolderKey)
        {
            JSObject oEventData = new JSObject();
            oEventData["ItemKey"] = sFolderKey;
            return oEventData;
        }

        [Fact]
        public void StandaloneSaveStoresEachFileAsANewDocumentUnderTheFolder()
        {
            string sFolder = DocumentServer.NewFolder();
            byte[] abText = Encoding.UTF8.GetBytes("minutes of the meeting\r\n");
            // 300000 bytes of i*7 wrapped to a byte, e.g. i=37 gives 259, stored as 3, so the
            // content is binary rather than text.
            byte[] abBinary = Enumerable.Range(0, 300000).Select(i => (byte)(i * 7)).ToArray();
            string sText = DocumentServer.TempFile("minutes.txt", abText);
            string sBinary = DocumentServer.TempFile("scan.pdf", abBinary);

            Assert.Equal(DialogResult.OK, ProgramTests.SaveAsThePage(SaveInto(sFolder), sText, sBinary));

            // Sorted by name because the store returns documents in no fixed order.
            var documents = DocumentServer.Documents(sFolder).OrderBy(d => d.FileName).ToArray();
            Assert.Equal(new[] { "minutes.txt", "scan.pdf" }, documents.Select(d => d.FileName));
            Assert.Equal(abText, documents[0].Bytes);
            Assert.Equal(abBinary, documents[1].Bytes);
        }

        [Fact]
        public void SaveOfAMissingFileOrWithoutAFolderLeavesTheStoreAsItWas()
        {
            string sFolder = DocumentServer.NewFolder();
            string sFile = DocumentServer.TempFile("note.txt", Encoding.UTF8.GetBytes("note"));
            // Counted before both failing saves and compared afterwards: neither may add a file.
            int iDocuments = DocumentServer.DocumentCount();

            Assert.Equal(DialogResult.Cancel, ProgramTests.SaveAsThePage(SaveInto(sFolder), Path.Combine(Path.GetTempPath(), "no-such-file.txt")));
            // An empty event data object has no ItemKey, so there is no folder to save into.
            Assert.Equal(DialogResult.Cancel, ProgramTests.SaveAsThePage(new JSObject(), sFile));

            Assert.Equal(iDocuments, DocumentServer.DocumentCount());
        }
    }
}
