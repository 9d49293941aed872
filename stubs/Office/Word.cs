// Stand-in for the Office object model (no host program): Microsoft.Office.Interop.Word.
// A document is an in-memory object with a file name, a save format and custom properties; a document
// opened from a file holds that file's bytes and writes them back when it is saved.
using System.Collections.Generic;
using System.IO;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveFormat
    {
        wdFormatXMLDocument = 12,
        wdFormatDocumentDefault = 16,
    }

    public enum WdWordDialog
    {
        wdDialogFileOpen = 80,
    }

    public delegate void ApplicationEvents4_DocumentBeforeSaveEventHandler(Document Doc, ref bool SaveAsUI, ref bool Cancel);

    public delegate void ApplicationEvents4_DocumentBeforeCloseEventHandler(Document Doc, ref bool Cancel);

    [System.Runtime.InteropServices.ProgId("Word.Application")]
    public class Application
    {
        private Document m_ActiveDocument;
        private readonly List<string> m_lstMacrosRun = new List<string>();

        public Application()
        {
            Documents = new Documents(this);
            Dialogs = new Dialogs(this);
        }

        public string Name
        {
            get { return "Microsoft Word"; }
        }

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

        /// <summary>Empty for Word's own default format (.docx).</summary>
        public string DefaultSaveFormat { get; set; } = string.Empty;

        public Documents Documents { get; }

        public Dialogs Dialogs { get; }

        /// <summary>The macros run so far ("'doc'!Macro"), in order: there is no VBA here to run them.</summary>
        public IList<string> MacrosRun
        {
            get { return m_lstMacrosRun; }
        }

        public object Run(string MacroName)
        {
            m_lstMacrosRun.Add(MacroName);
            return null;
        }

        public event ApplicationEvents4_DocumentBeforeSaveEventHandler DocumentBeforeSave;

        public event ApplicationEvents4_DocumentBeforeCloseEventHandler DocumentBeforeClose;

        internal bool RaiseBeforeSave(Document oDoc)
        {
            bool bSaveAsUI = false, bCancel = false;
            DocumentBeforeSave?.Invoke(oDoc, ref bSaveAsUI, ref bCancel);
            return !bCancel;
        }

        internal bool RaiseBeforeClose(Document oDoc)
        {
            bool bCancel = false;
            DocumentBeforeClose?.Invoke(oDoc, ref bCancel);
            return !bCancel;
        }
    }

    public class Documents
    {
        private readonly Application m_App;

        internal Documents(Application oApp)
        {
            m_App = oApp;
        }

        /// <summary>Reads the file and makes it the active document.</summary>
        public Document Open(string FileName)
        {
            Document oDoc = new Document(FileName) { Application = m_App, Bytes = File.ReadAllBytes(FileName) };
            m_App.ActiveDocument = oDoc;
            return oDoc;
        }
    }

    public class Dialogs
    {
        private readonly Dictionary<WdWordDialog, Dialog> m_dictDialogs = new Dictionary<WdWordDialog, Dialog>();
        private readonly Application m_App;

        internal Dialogs(Application oApp)
        {
            m_App = oApp;
        }

        public Dialog this[WdWordDialog Index]
        {
            get
            {
                if (!m_dictDialogs.ContainsKey(Index))
                {
                    m_dictDialogs[Index] = new Dialog(m_App);
                }
                return m_dictDialogs[Index];
            }
        }
    }

    /// <summary>
    /// Word's open dialog. Nobody sits in front of it: the file the user picks is the one set in
    /// Name beforehand (the host's part); without one the user cancels.
    /// </summary>
    public class Dialog
    {
        private readonly Application m_App;

        internal Dialog(Application oApp)
        {
            m_App = oApp;
        }

        public string Name { get; set; }

        /// <summary>-1 when the picked file was opened, 0 when cancelled.</summary>
        public int Show(object TimeOut = null)
        {
            if (string.IsNullOrEmpty(Name) || !File.Exists(Name))
            {
                return 0;
            }
            m_App.Documents.Open(Name);
            return -1;
        }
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

        public string FullName { get; private set; }

        public string Name
        {
            get { return Path.GetFileName(FullName); }
        }

        public Application Application { get; internal set; }

        /// <summary>The document's content: the bytes of its file.</summary>
        public byte[] Bytes { get; set; } = new byte[0];

        /// <summary>A WdSaveFormat value; 0 until set.</summary>
        public int SaveFormat { get; set; }

        public bool Saved { get; set; }

        public DocumentProperties CustomDocumentProperties
        {
            get { return m_CustomDocumentProperties; }
        }

        /// <summary>Writes the bytes to the file, unless a DocumentBeforeSave handler cancels.</summary>
        public void Save()
        {
            if (Application == null || Application.RaiseBeforeSave(this))
            {
                File.WriteAllBytes(FullName, Bytes);
                Saved = true;
            }
        }

        public void SaveAs(string FileName)
        {
            FullName = FileName;
            File.WriteAllBytes(FullName, Bytes);
            Saved = true;
        }

        /// <summary>Closes the document unless a DocumentBeforeClose handler cancels.</summary>
        public void Close()
        {
            if (Application != null && Application.RaiseBeforeClose(this))
            {
                Application.ActiveDocument = null;
            }
        }
    }
}
