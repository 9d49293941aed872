// Stand-in for the Office object model (no host program): Microsoft.Office.Interop.PowerPoint.
// A presentation opened from a file holds that file's bytes and writes them when it is saved.
using System;
using System.IO;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    [System.Runtime.InteropServices.ProgId("PowerPoint.Application")]
    public class Application
    {
        private readonly Presentations m_Presentations;

        public Application()
        {
            m_Presentations = new Presentations(this);
        }

        public string Name
        {
            get { return "Microsoft PowerPoint"; }
        }

        /// <summary>The version string, as the host would report it; null until set.</summary>
        public string Version { get; set; }

        public Presentations Presentations
        {
            get { return m_Presentations; }
        }

        /// <summary>Null while no presentation is open.</summary>
        public Presentation ActivePresentation { get; set; }

        /// <summary>The main window caption; empty until set.</summary>
        public string Caption { get; set; } = string.Empty;
    }

    public class Presentations
    {
        private readonly Application m_App;

        internal Presentations(Application oApp)
        {
            m_App = oApp;
        }

        /// <summary>
        /// The host system's ODMA manager: turns an ODMA document name ("::ODMA\...") into the local
        /// file of that document, as the document system that provides it gives it; set by the host.
        /// </summary>
        public static Func<string, string> OdmaManager { get; set; }

        /// <summary>
        /// Reads the file (when there is one under that name; an ODMA name through the ODMA manager)
        /// and makes it the active presentation. The flags are accepted but not acted on: there is no
        /// window and no file lock.
        /// </summary>
        public Presentation Open(string FileName, MsoTriState ReadOnly, MsoTriState Untitled, MsoTriState WithWindow)
        {
            if (OdmaManager != null && FileName.StartsWith("::ODMA\\", StringComparison.OrdinalIgnoreCase))
            {
                FileName = OdmaManager(FileName);
            }
            Presentation oPresentation = new Presentation(FileName);
            if (File.Exists(FileName))
            {
                oPresentation.Bytes = File.ReadAllBytes(FileName);
            }
            m_App.ActivePresentation = oPresentation;
            return oPresentation;
        }
    }

    public class Presentation
    {
        public Presentation(string sFullName)
        {
            FullName = sFullName;
            Saved = MsoTriState.msoTrue;
        }

        public string FullName { get; private set; }

        public string Name
        {
            get { return Path.GetFileName(FullName); }
        }

        /// <summary>The presentation's content: the bytes of its file.</summary>
        public byte[] Bytes { get; set; } = new byte[0];

        public MsoTriState Saved { get; set; }

        public void Save()
        {
            File.WriteAllBytes(FullName, Bytes);
            Saved = MsoTriState.msoTrue;
        }

        public void SaveAs(string FileName)
        {
            FullName = FileName;
            Save();
        }
    }
}
