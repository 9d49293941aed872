using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using EO.WebBrowser;
using JoinNow;
using Microsoft.Office.Core;
using Outlook = Microsoft.Office.Interop.Outlook;

/// <summary>
/// Plays Outlook with the add-in: selects two mails (one with two attachments) in the explorer and
/// clicks Save, or clicks it with nothing selected, or opens a new mail and clicks Attach. In the
/// JOIN Now window it plays the page: it picks the folder (attachments too, deletion as asked), or
/// the stored documents to attach.
/// Usage: OUTLOOK.exe save FOLDERKEY [delete] | empty | attach KEY=NAME...
/// </summary>
static class OutlookHost
{
    class RibbonControl : IRibbonControl
    {
        public RibbonControl(string sId, string sTag) { Id = sId; Tag = sTag; }
        public string Id { get; }
        public string Tag { get; }
    }

    static Action<WebView> m_oPageAction;

    [STAThread]
    static void Main(string[] args)
    {
        Application.Idle += (sender, e) => { var oPageAction = m_oPageAction; m_oPageAction = null; oPageAction?.Invoke(frmMain.Instance.Controls.OfType<EO.WinForm.WebControl>().Single().WebView); };
        Outlook.Application oApp = new Outlook.Application();
        Outlook.Explorer oExplorer = oApp.ActiveExplorer();
        switch (args[0])
        {
            case "save":
            case "empty":
                Outlook.MailItem[] aoMails = { Mail(oApp, "Quarterly figures", "Anna", "anna@example.org", "bert@example.org", "figures.csv", "notes.txt"), Mail(oApp, "Lunch on Friday", "Carl", "carl@example.org", "anna@example.org") };
                if (args[0] == "save")
                    Array.ForEach(aoMails, oExplorer.AddToSelection);
                JSObject oSave = new JSObject();
                oSave["ItemKey"] = args.Length > 1 ? args[1] : null;
                oSave["FileDescription"] = "Filed from Outlook";
                oSave["SaveAttachments"] = true;
                oSave["DeleteEmail"] = args.Length > 2 && args[2] == "delete";
                m_oPageAction = oPage => oPage.InvokeJSExtensionFunction(frmMain.JSSAVE, oSave);
                Click(Connect(oApp, "Microsoft.Outlook.Explorer"), "btnSave", null);
                Console.WriteLine("JOIN Now window " + (m_oPageAction == null ? "shown" : "not shown"));
                // Outlook quits: the add-in's uploads still running are waited for. When the filing
                // has ended, the process ends and tells where each mail is.
                oApp.Quit();
                AppDomain.CurrentDomain.ProcessExit += (sender, e) => Array.ForEach(aoMails, oMail =>
                    Console.WriteLine("\"" + oMail.Subject + "\" " + (oApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems).Items.Find("[Subject]=" + oMail.Subject) != null ? "deleted" : "kept")));
                break;
            case "attach":
                Outlook.MailItem oNew = (Outlook.MailItem)oApp.CreateItem(Outlook.OlItemType.olMailItem);
                oNew.Subject = "The documents you asked for";
                oNew.Display();
                JSObject[] aoPicked = args.Skip(1).Select(s => s.Split('=')).Select(a => { JSObject o = new JSObject(); o["FileKey"] = a[0]; o["FileName"] = a[1]; o["Extension"] = Path.GetExtension(a[1]); o["Selected"] = true; return o; }).ToArray();
                m_oPageAction = oPage => oPage.InvokeJSExtensionFunction(frmMain.JSSELECT, aoPicked);
                Click(Connect(oApp, "Microsoft.Outlook.Mail.Compose"), "btnAttach", "SingleWindow");
                for (int i = 1; i <= oNew.Attachments.Count; i++)
                {
                    Console.WriteLine("attachment " + oNew.Attachments[i].FileName + " (" + oNew.Attachments[i].Size + " bytes)");
                }
                break;
        }
    }

    /// <summary>Creates the add-in by its ProgId as Outlook does, connects it and shows the window's ribbon.</summary>
    static WelriNor.Connect Connect(Outlook.Application oApp, string sRibbonId)
    {
        Type tConnect = typeof(WelriNor.Connect).Assembly.GetTypes()
            .Single(t => t.GetCustomAttributes(typeof(ProgIdAttribute), false).Cast<ProgIdAttribute>().Any(a => a.Value == "WelriNor.Connect"));
        WelriNor.Connect oConnect = (WelriNor.Connect)Activator.CreateInstance(tConnect);
        Array custom = new object[0];
        oConnect.OnConnection(oApp, Extensibility.ext_ConnectMode.ext_cm_Startup, null, ref custom);
        Console.WriteLine(sRibbonId + ": " + oConnect.GetCustomUI(sRibbonId).Length + " characters of ribbon");
        return oConnect;
    }

    static void Click(WelriNor.Connect oConnect, string sId, string sTag)
    {
        RibbonControl oControl = new RibbonControl(sId, sTag);
        Console.WriteLine(oConnect.GetLabel(oControl) + ": " + oConnect.GetSupertip(oControl));
        oConnect.ProcessAction(oControl);
    }

    /// <summary>A received mail with text files as attachments.</summary>
    static Outlook.MailItem Mail(Outlook.Application oApp, string sSubject, string sFrom, string sFromAddress, string sTo, params string[] asAttachments)
    {
        Outlook.MailItem oMail = (Outlook.MailItem)oApp.CreateItem(Outlook.OlItemType.olMailItem);
        oMail.Subject = sSubject;
        oMail.SenderName = sFrom;
        oMail.SenderEmailAddress = sFromAddress;
        oMail.SenderEmailType = "SMTP";
        oMail.Recipients.Add(sTo);
        oMail.SentOn = oMail.ReceivedTime = DateTime.Now;
        oMail.Body = "Text of \"" + sSubject + "\".";
        foreach (string sName in asAttachments)
        {
            string sFile = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName, sName);
            File.WriteAllText(sFile, "Attachment " + sName + " of \"" + sSubject + "\".\r\n");
            oMail.Attachments.Add(sFile, Outlook.OlAttachmentType.olByValue, 1, sName);
        }
        return oMail;
    }
}
