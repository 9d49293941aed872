/*
 * Drives DornenoOfficeFile the way an office program would, with every call run through
 * OfficeProgram.RunClosingWarnings so that warning boxes are closed and counted on a separate STA
 * thread. The tests share process-wide state: the UseSingleLogon option on DocumentServer, the
 * environment's User, Trace.Listeners, Common.CurrentEnvironment and the DornenoDirect2 settings.
 * They switch the option off again afterwards, and they remove the listener and the extra settings
 * in finally blocks. Each test checks one area: reading a stored item with no warning, a refused
 * licence that gives a single warning and empty results, and the listing and switching of
 * environments by ODMA prefix.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Dorneno.ObreNix;
using JoinNow;
using JoinNow.Tests;
using Microsoft.VisualBasic;
using Xunit;

namespace ObreNix.Tests
{
    public class OfficeLinkTests
    {
        /// <summary>Trace lines written while the listener is in place.</summary>
        class TraceLines : TraceListener
        {
            /// <summary>
            /// WriteLine can be called from the calls' own thread, so the list is locked on each
            /// add. Write is ignored, so only whole lines are collected.
            /// </summary>
            public readonly List<string> Lines = new List<string>();
            public override void Write(string sMessage) { }
            public override void WriteLine(string sMessage) { lock (Lines) Lines.Add(sMessage); }
        }

        [Fact]
        public void GetMailMergeInfoExReturnsTheStoredItemWithoutAskingTheLicence()
        {
            // Single logon gives the link a signed-in user; the option is switched back off after
            // the run.
            DocumentServer.SetOption("UseSingleLogon", true);
            // Writes an item XML and its content under DocumentServer.Store and returns the new
            // upper-case key.
            string sKey = OfficeProgram.StoreDocument("PROJ1", "letter.docx");
            string sItem = null, sMissing = null;

            // Both lookups share one run, so the box count of zero covers the known key and the
            // unknown one.
            int iBoxes = OfficeProgram.RunClosingWarnings(() =>
            {
                DornenoOfficeFile oLink = new DornenoOfficeFile();
                sItem = oLink.GetMailMergeInfoEx(sKey, "DOCUMENT");
                sMissing = oLink.GetMailMergeInfoEx("NOSUCHKEY", "DOCUMENT");
            });
            DocumentServer.SetOption("UseSingleLogon", false);

            // A known key must return item XML with its key and file name, and an unknown key must
            // return an empty string.
            XElement oItem = XElement.Parse(sItem);
            Assert.Equal(sKey, (string)oItem.Element("ITEMKEY"));
            Assert.Equal("letter.docx", (string)oItem.Element("FILENAME"));
            Assert.Equal(string.Empty, sMissing);
            Assert.Equal(0, iBoxes);
        }

        [Fact]
        public void TheLicenceGateWarnsOncePerProcessAndDoesNoWork()
        {
            JoinNowEnvironment oEnvironment = DocumentServer.Environment;
            string sFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".docx");
            File.WriteAllText(sFile, "letter");
            // Number of stored documents before the calls; the end of the test compares against it
            // to show InsertFile stored nothing.
            int iStored = DocumentServer.DocumentCount();
            TraceLines oTrace = new TraceLines();
            // The listener is added for the duration of the test so the warning text that is
            // written can be checked.
            Trace.Listeners.Add(oTrace);
            try
            {
                // No user can sign in: the licence stays unknown, nothing is done and nothing is shown.
                oEnvironment.User = null;
                DocumentServer.SetOption("UseSingleLogon", false);
                string sBooksWithoutLogin = null;
                // With no user and single logon off, the call must return an empty string and show
                // no box.
                int iBoxesWithoutLogin = OfficeProgram.RunClosingWarnings(() => sBooksWithoutLogin = new DornenoOfficeFile().GetDocumentBooks());
                Assert.Equal(0, iBoxesWithoutLogin);
                Assert.Equal(string.Empty, sBooksWithoutLogin);

                // Signed in, the server refuses the link library: one warning for the whole process.
                DocumentServer.SetOption("UseSingleLogon", true);
                // These starting values differ from the expected ones, so the asserts prove that
                // InsertFile set iInsert to 0 and left sItemKey as it was passed.
                int iInsert = -2;
                string sItemKey = "KEPT", sBooks = null, sFound = null, sAllBooks = null;
                int iBoxes = OfficeProgram.RunClosingWarnings(() =>
                {
                    DornenoOfficeFile oLink = new DornenoOfficeFile();
                    iInsert = oLink.InsertFile(sFile, ref sItemKey, "BOOK1", "", "", "", "<ITEM><TEXT1>Letter</TEXT1></ITEM>");
                    sBooks = oLink.GetDocumentBooks();
                    sFound = oLink.SearchDocuments("DOCUMENT", "BOOK1", "Letter");
                    // A second DornenoOfficeFile instance still adds no box, which shows the
                    // warning is once per process and not once per instance.
                    sAllBooks = new DornenoOfficeFile().GetAllDocumentBooks();
                });

                Assert.Equal(1, iBoxes);
                // Exactly one trace line starts with "Error occurred:", and it carries the English
                // licence warning.
                Assert.Equal(new[] { "Error occurred:" + Common.LoadString("LicensekeyDisableWarning", "EN") }, oTrace.Lines.Where(l => l.StartsWith("Error occurred:")).ToArray());
                Assert.Equal(0, iInsert);
                Assert.Equal("KEPT", sItemKey);
                Assert.Equal(string.Empty, sBooks);
                Assert.Equal(string.Empty, sFound);
                Assert.Equal(string.Empty, sAllBooks);
                Assert.Equal(iStored, DocumentServer.DocumentCount());
            }
            finally
            {
                // Removed in finally so the listener does not collect lines from later tests.
                Trace.Listeners.Remove(oTrace);
                DocumentServer.SetOption("UseSingleLogon", false);
                File.Delete(sFile);
            }
        }

        [Fact]
        public void EnvironmentsMarkTheOneInUseAndActiveEnvironmentSwitchesByPrefix()
        {
            // Kept so the environment in use can be restored after the switch below.
            JoinNowEnvironment oCurrent = DocumentServer.Environment;
            // Interaction.SaveSetting writes a second environment, with the same server URL, to
            // the Visual Basic settings in the user's registry; DeleteSetting removes it again in
            // finally.
            Interaction.SaveSetting("DornenoDirect2", "Config", "ServerLocation", DocumentServer.Url);
            Interaction.SaveSetting("DornenoDirect2", "Config", "Description", "Second");
            try
            {
                DornenoOfficeFile oLink = new DornenoOfficeFile();
                // Only the environment already in use is marked active, even though a second one
                // is listed.
                Assert.Equal(new[] { oCurrent.ODMAPrefix }, ActivePrefixes(oLink.Environments));
                Assert.Contains("Second", XElement.Parse(oLink.Environments).Elements("ENVIRONMENT").Select(e => (string)e.Element("DESCRIPTION")));

                // A prefix that matches no environment leaves the active one unchanged.
                oLink.ActiveEnvironment = "::ODMA\\DECOSDOCUnknown\\";
                Assert.Equal(oCurrent.ODMAPrefix, oLink.ActiveEnvironment);

                // Switching to the second environment's prefix makes it the only active entry in
                // the list.
                oLink.ActiveEnvironment = "::ODMA\\DECOSDOC2\\";
                Assert.Equal("::ODMA\\DECOSDOC2\\", oLink.ActiveEnvironment);
                Assert.Equal(new[] { "::ODMA\\DECOSDOC2\\" }, ActivePrefixes(oLink.Environments));
            }
            finally
            {
                // Switching changes the process-wide environment in use, so it is put back for the
                // tests that follow.
                Common.CurrentEnvironment = oCurrent;
                Interaction.DeleteSetting("DornenoDirect2");
            }
        }

        /// <summary>
        /// Returns ODMAPREFIX for each ENVIRONMENT whose ACTIVE is exactly "1", in document order;
        /// for two entries with ACTIVE "0" and "1", it returns just the second prefix.
        /// </summary>
        static string[] ActivePrefixes(string sEnvironments)
        {
            return XElement.Parse(sEnvironments).Elements("ENVIRONMENT").Where(e => (string)e.Element("ACTIVE") == "1")
                .Select(e => (string)e.Element("ODMAPREFIX")).ToArray();
        }
    }
}
