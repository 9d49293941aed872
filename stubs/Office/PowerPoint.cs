// Stand-in for the Office object model (no host program): Microsoft.Office.Interop.PowerPoint.
// Opening a presentation records its path; nothing is read from or written to the file.
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.PowerPoint
{
    [System.Runtime.InteropServices.ProgId("PowerPoint.Application")]
    public class Application
    {
        private readonly Presentations m_Presentations = new Presentations();

        public Presentations Presentations
        {
            get { return m_Presentations; }
        }

        /// <summary>The main window caption; empty until set.</summary>
        public string Caption { get; set; } = string.Empty;
    }

    public class Presentations
    {
        internal Presentations()
        {
        }

        /// <summary>The flags are accepted but not acted on: there is no window and no file lock.</summary>
        public Presentation Open(string FileName, MsoTriState ReadOnly, MsoTriState Untitled, MsoTriState WithWindow)
        {
            return new Presentation(FileName);
        }
    }

    public class Presentation
    {
        internal Presentation(string sFullName)
        {
            FullName = sFullName;
            Saved = MsoTriState.msoTrue;
        }

        public string FullName { get; }

        public MsoTriState Saved { get; set; }
    }
}
