using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using EO.WebBrowser;
using JoinNow;
using Microsoft.Office.Core;
using Word = Microsoft.Office.Interop.Word;
using Excel = Microsoft.Office.Interop.Excel;
using PowerPoint = Microsoft.Office.Interop.PowerPoint;

/// <summary>
/// Plays Office with the add-in: makes a stand-in Word, Excel or PowerPoint with the file open,
/// creates the add-in by its ProgId, connects it, asks for the ribbon and clicks its buttons. In
/// the JOIN Now window it plays the page: it picks the folder to save in, the stored document to
/// open, or cancels. Word's New opens the template given as the user's pick in Word's own dialog.
/// Usage: OfficeHost.exe word|excel|powerpoint FOLDERKEY FILE [TEMPLATE]
/// </summary>
static class OfficeHost
{
    class RibbonControl : IRibbonControl
    {
        public RibbonControl(string sId) { Id = sId; }
        public string Id { get; }
        public string Tag { get { return null; } }
    }

    static WelriNor.Connect m_oConnect;

    [STAThread]
    static void Main(string[] args)
    {
        string sApp = args[0], sFolder = args[1], sFile = Path.GetFullPath(args[2]);

        // Save as a new document, change it and save it again; then cancel a save.
        dynamic oApp = Start(sApp, sFile);
        Click("btnSave", oPage => oPage.InvokeJSExtensionFunction(frmMain.JSSAVE, Folder(sFolder)));
        string sKey = Path.GetFileNameWithoutExtension(Document(oApp).FullName);
        Console.WriteLine("saved as " + sKey + ": " + Document(oApp).FullName);
        Document(oApp).Bytes = Encoding.UTF8.GetBytes("changed " + DateTime.Now.ToString("HH:mm:ss"));
        Click("btnSave", null);
        Console.WriteLine("saved again: " + Encoding.UTF8.GetString(Document(oApp).Bytes));

        oApp = Start(sApp, sFile);
        Click("btnSave", oPage => oPage.InvokeJSExtensionFunction(frmMain.JSCANCEL));
        Console.WriteLine("save cancelled: " + Document(oApp).FullName);

        // Open the stored document in a new instance of the program.
        oApp = Start(sApp, null);
        JSObject oPick = new JSObject();
        oPick["FileKey"] = sKey;
        oPick["FileName"] = Path.GetFileName(sFile);
        Click("btnOpen", oPage => oPage.InvokeJSExtensionFunction(frmMain.JSSELECT, oPick));
        Console.WriteLine("opened " + Document(oApp).FullName + ": " + Encoding.UTF8.GetString(Document(oApp).Bytes));

        if (sApp == "word" && args.Length > 3)
        {
            oApp.Dialogs[Word.WdWordDialog.wdDialogFileOpen].Name = Path.GetFullPath(args[3]);
            Click("btnNew", null);
            Console.WriteLine("new from " + Document(oApp).FullName + ", macros run: " + string.Join(", ", oApp.MacrosRun));
        }
    }

    /// <summary>The program with the file open (none for null), and the add-in connected to it.</summary>
    static dynamic Start(string sApp, string sFile)
    {
        dynamic oApp;
        switch (sApp)
        {
            case "word":
                oApp = new Word.Application { Version = "16.0" };
                if (sFile != null) oApp.Documents.Open(sFile);
                break;
            case "excel":
                oApp = new Excel.Application { Version = "16.0" };
                if (sFile != null) oApp.Workbooks.Open(sFile);
                // Excel's main window is the one in front.
                Environment.SetEnvironmentVariable("FOREGROUND_WINDOW_CLASS", "XLMAIN");
                break;
            default:
                oApp = new PowerPoint.Application { Version = "16.0" };
                // The system's ODMA manager hands an ODMA name to the document system, which
                // downloads the document and gives its local file.
                PowerPoint.Presentations.OdmaManager = sOdmaName =>
                {
                    JoinNowFileTransfer oTransfer = new JoinNowFileTransfer(sOdmaName, true, Common.CurrentUser, Common.ActiveEnvironment);
                    return oTransfer.DownloadFile() == (int)Common.ODMA_Download.ODMA_DOWNLD_OK ? oTransfer.FilePath : sOdmaName;
                };
                if (sFile != null) oApp.Presentations.Open(sFile, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue);
                break;
        }

        // Office finds the add-in's class by its ProgId.
        Type tConnect = typeof(WelriNor.Connect).Assembly.GetTypes()
            .Single(t => t.GetCustomAttributes(typeof(ProgIdAttribute), false).Cast<ProgIdAttribute>().Any(a => a.Value == "WelriNor.Connect"));
        m_oConnect = (WelriNor.Connect)Activator.CreateInstance(tConnect);
        Array custom = new object[0];
        m_oConnect.OnConnection(oApp, Extensibility.ext_ConnectMode.ext_cm_Startup, null, ref custom);
        string sRibbon = m_oConnect.GetCustomUI("Microsoft." + sApp);
        foreach (string sId in new[] { "btnNew", "btnOpen", "btnSave" }.Where(sId => sRibbon.Contains("\"" + sId + "\"")))
        {
            Console.WriteLine(sId + ": " + m_oConnect.GetLabel(new RibbonControl(sId)) + " - " + m_oConnect.GetScreentip(new RibbonControl(sId)));
        }
        return oApp;
    }

    /// <summary>Clicks the button; when the JOIN Now window shows, the page plays its part after a second.</summary>
    static void Click(string sId, Action<WebView> onPageShown)
    {
        if (onPageShown != null)
        {
            Timer oTimer = new Timer { Interval = 1000 };
            oTimer.Tick += (sender, e) =>
            {
                if (frmMain.Instance.Visible)
                {
                    oTimer.Dispose();
                    onPageShown(frmMain.Instance.Controls.OfType<EO.WinForm.WebControl>().Single().WebView);
                }
            };
            oTimer.Start();
        }
        m_oConnect.ProcessAction(new RibbonControl(sId));
    }

    static JSObject Folder(string sFolder)
    {
        JSObject oSave = new JSObject();
        oSave["ItemKey"] = sFolder;
        return oSave;
    }

    static dynamic Document(dynamic oApp)
    {
        if (oApp is Word.Application) return oApp.ActiveDocument;
        if (oApp is Excel.Application) return oApp.ActiveWorkbook;
        return oApp.ActivePresentation;
    }
}
