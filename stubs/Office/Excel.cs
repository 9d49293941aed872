// Stand-in for the Office object model (no host program): Microsoft.Office.Interop.Excel.
// A workbook holds the bytes of the file it was opened from and writes them when it is saved; the
// program raises its before-save and before-close events as Excel does.
using System.IO;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlFileFormat
    {
        xlCSV = 6,
        xlCSVMac = 22,
        xlCSVMSDOS = 24,
        xlExcel12 = 50,
        xlOpenXMLWorkbook = 51,
        xlOpenXMLWorkbookMacroEnabled = 52,
        xlExcel8 = 56,
        xlCSVUTF8 = 62,
    }

    public enum XlBuiltInDialog
    {
        xlDialogSaveAs = 5,
    }

    public delegate void AppEvents_WorkbookBeforeSaveEventHandler(Workbook Wb, bool SaveAsUI, ref bool Cancel);

    public delegate void AppEvents_WorkbookBeforeCloseEventHandler(Workbook Wb, ref bool Cancel);

    public class _Application
    {
        public LanguageSettings LanguageSettings { get; } = new LanguageSettings();
    }

    [System.Runtime.InteropServices.ProgId("Excel.Application")]
    public class Application : _Application
    {
        public Application()
        {
            Workbooks = new Workbooks(this);
        }

        public string Name
        {
            get { return "Microsoft Excel"; }
        }

        /// <summary>The version string, as the host would report it; null until set.</summary>
        public string Version { get; set; }

        public int CalculationVersion { get; set; }

        public Workbooks Workbooks { get; }

        /// <summary>Null while no workbook is open.</summary>
        public Workbook ActiveWorkbook { get; set; }

        public Dialogs Dialogs { get; } = new Dialogs();

        public event AppEvents_WorkbookBeforeSaveEventHandler WorkbookBeforeSave;

        public event AppEvents_WorkbookBeforeCloseEventHandler WorkbookBeforeClose;

        internal bool RaiseBeforeSave(Workbook oWb)
        {
            bool bCancel = false;
            WorkbookBeforeSave?.Invoke(oWb, false, ref bCancel);
            return !bCancel;
        }

        internal bool RaiseBeforeClose(Workbook oWb)
        {
            bool bCancel = false;
            WorkbookBeforeClose?.Invoke(oWb, ref bCancel);
            return !bCancel;
        }
    }

    public class Workbooks
    {
        private readonly Application m_App;

        internal Workbooks(Application oApp)
        {
            m_App = oApp;
        }

        /// <summary>Reads the file and makes it the active workbook.</summary>
        public Workbook Open(string Filename)
        {
            Workbook oWb = new Workbook(m_App, Filename) { Bytes = File.ReadAllBytes(Filename) };
            m_App.ActiveWorkbook = oWb;
            return oWb;
        }
    }

    public class Dialogs
    {
        public Dialog this[XlBuiltInDialog Index]
        {
            get { return new Dialog(); }
        }
    }

    /// <summary>A built-in dialog; nobody sits in front of it, so it is cancelled.</summary>
    public class Dialog
    {
        public bool Show()
        {
            return false;
        }
    }

    public class _Workbook
    {
        private readonly Application m_App;

        internal _Workbook(Application oApp, string sFullName)
        {
            m_App = oApp;
            FullName = sFullName;
        }

        public string FullName { get; private set; }

        /// <summary>A local file's full name, as a path.</summary>
        public string FullNameURLEncoded
        {
            get { return FullName; }
        }

        public string Name
        {
            get { return Path.GetFileName(FullName); }
        }

        public XlFileFormat FileFormat { get; set; } = XlFileFormat.xlOpenXMLWorkbook;

        /// <summary>The workbook's content: the bytes of its file.</summary>
        public byte[] Bytes { get; set; } = new byte[0];

        /// <summary>Writes the bytes to the file, unless a WorkbookBeforeSave handler cancels.</summary>
        public void Save()
        {
            if (m_App.RaiseBeforeSave((Workbook)this))
            {
                File.WriteAllBytes(FullName, Bytes);
            }
        }

        public void SaveAs(object Filename = null, object FileFormat = null)
        {
            FullName = (string)Filename;
            if (FileFormat != null)
            {
                this.FileFormat = (XlFileFormat)FileFormat;
            }
            File.WriteAllBytes(FullName, Bytes);
        }

        /// <summary>Closes the workbook unless a WorkbookBeforeClose handler cancels.</summary>
        public void Close()
        {
            if (m_App.RaiseBeforeClose((Workbook)this) && m_App.ActiveWorkbook == this)
            {
                m_App.ActiveWorkbook = null;
            }
        }
    }

    public class Workbook : _Workbook
    {
        internal Workbook(Application oApp, string sFullName) : base(oApp, sFullName)
        {
        }
    }
}
