using System;
using System.Linq;
using System.Windows.Forms;
using EO.WebBrowser;
using JoinNow;

/// <summary>
/// Plays the JOIN web page's part: starts JoinNow with the files given, as its command line would,
/// and once the main window shows, reports a save into the folder through the function the window
/// registered, as the page does when the user picks the folder.
/// Usage: SaveFiles.exe FOLDERKEY FILE...
/// </summary>
static class SaveFiles
{
    static string m_sFolderKey;
    static frmMain m_oMainForm;

    [STAThread]
    static int Main(string[] args)
    {
        m_sFolderKey = args[0];
        Application.Idle += OnIdle;
        typeof(frmMain).Assembly.EntryPoint.Invoke(null, new object[] { args.Skip(1).ToArray() });
        Console.WriteLine("JoinNow closed with " + m_oMainForm.DialogResult);
        return m_oMainForm.DialogResult == DialogResult.OK ? 0 : 1;
    }

    static void OnIdle(object sender, EventArgs e)
    {
        Application.Idle -= OnIdle;
        m_oMainForm = frmMain.Instance;
        WebView oPage = m_oMainForm.Controls.OfType<EO.WinForm.WebControl>().Single().WebView;
        JSObject oSave = new JSObject();
        oSave["ItemKey"] = m_sFolderKey;
        oPage.InvokeJSExtensionFunction(frmMain.JSSAVE, oSave);
    }
}
