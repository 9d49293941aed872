// Stand-in for the Office object model (no host program): Microsoft.Office.Interop.Word.
// A document is an in-memory object with a file name, a save format and custom properties.
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveFormat
    {
        wdFormatXMLDocument = 12,
        wdFormatDocumentDefault = 16,
    }

    [System.Runtime.InteropServices.ProgId("Word.Application")]
    public class Application
    {
        private Document m_ActiveDocument;

        /// <summary>Throws InvalidOperationException while no document is open.</summary>
        public Document ActiveDocument
        {
            get
            {
                if (m_ActiveDocument == null)
                {
                    throw new System.InvalidOperationException("No document is open.");
                }
                return m_ActiveDocument;
            }
            set { m_ActiveDocument = value; }
        }

        /// <summary>The version string, as the host would report it; null until set.</summary>
        public string Version { get; set; }
    }

    public class Document
    {
        private readonly DocumentProperties m_CustomDocumentProperties = new DocumentProperties();

        /// <summary>An empty full name stands for a document that was never saved.</summary>
        public Document(string fullName = "")
        {
            FullName = fullName ?? string.Empty;
            Saved = true;
        }

        public string FullName { get; }

        /// <summary>A WdSaveFormat value; 0 until set.</summary>
        public int SaveFormat { get; set; }

        public bool Saved { get; set; }

        public DocumentProperties CustomDocumentProperties
        {
            get { return m_CustomDocumentProperties; }
        }
    }
}
