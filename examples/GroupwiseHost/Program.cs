/*
 * Stands in for both GroupWise and the JOIN web page to drive the item processor. Main first
 * stores what the page should do in m_oPageAction, then makes the blocking call; the
 * Application.Idle handler runs that action against the JoinNow window's web view once the message
 * loop idles. Items built by Item answer the processor's save and delete events by writing text
 * files and logging.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using EO.WebBrowser;
using JoinNow;

/// <summary>
/// Plays the GroupWise plug-in: it files mail items into the document system and attaches stored
/// documents, answering the items' events by writing the files asked for; it also plays the JOIN
/// web page's part in the JoinNow window, as examples/SaveFiles does.
/// Usage: GroupwiseHost.exe save FOLDERKEY [delete] | empty | cancel | attach KEY=NAME...
/// </summary>
static class GroupwiseHost
{
    /// <summary>
    /// Set before the blocking call and cleared by the first Idle event, so each action runs at
    /// most once.
    /// </summary>
    static Action<WebView> m_oPageAction;

    [STAThread]
    static void Main(string[] args)
    {
        // The field is taken and cleared before the call, so later idle events do nothing; Single
        // throws unless the form has exactly one WebControl.
        Application.Idle += (sender, e) => { var oPageAction = m_oPageAction; m_oPageAction = null; oPageAction?.Invoke(frmMain.Instance.Controls.OfType<EO.WinForm.WebControl>().Single().WebView); };
        switch (args[0])
        {
            case "save":
            case "empty":
                JSObject oSave = new JSObject();
                // Without a folder key the request carries a null ItemKey.
                oSave["ItemKey"] = args.Length > 1 ? args[1] : null;
                oSave["FileDescription"] = "Filed from GroupWise";
                oSave["SaveAttachments"] = true;
                // Deletion is asked for only when the third argument is exactly delete.
                oSave["DeleteEmail"] = args.Length > 2 && args[2] == "delete";
                m_oPageAction = oPage => oPage.InvokeJSExtensionFunction(frmMain.JSSAVE, oSave);
                // empty files no items; save files two, the first with two attachments.
                SaveInDorneno(args[0] == "empty" ? new List<GroupwiseItem>() : new List<GroupwiseItem> {
                    Item("Quarterly figures", "anna@example.org", "bert@example.org", "2026-03-02 09:15", "figures.csv", "notes.txt"),
                    Item("Lunch on Friday", "carl@example.org", "anna@example.org", "2026-03-03 11:40") });
                break;
            case "cancel":
                m_oPageAction = oPage => oPage.InvokeJSExtensionFunction(frmMain.JSCANCEL);
                SaveInDorneno(new List<GroupwiseItem> { Item("Not filed", "anna@example.org", "bert@example.org", "2026-03-04 08:00", "draft.txt") });
                break;
            case "attach":
                // Each KEY=NAME becomes a selected document: 42=report.docx gives FileKey 42,
                // FileName report.docx, Extension .docx; an argument without = makes a[1] throw.
                JSObject[] aoPicked = args.Skip(1).Select(s => s.Split('=')).Select(a => { JSObject o = new JSObject(); o["FileKey"] = a[0]; o["FileName"] = a[1]; o["Extension"] = Path.GetExtension(a[1]); o["Selected"] = true; return o; }).ToArray();
                m_oPageAction = oPage => oPage.InvokeJSExtensionFunction(frmMain.JSSELECT, aoPicked);
                GroupwiseItem oReply = new GroupwiseItem { JoinNowForm = frmMain.Instance };
                Console.WriteLine("attach: \"" + oReply.AddAttachments() + "\"");
                break;
        }
    }

    static void SaveInDorneno(List<GroupwiseItem> lstItems)
    {
        GroupwiseItemProcessor oProcessor = new GroupwiseItemProcessor { JoinNowForm = frmMain.Instance };
        oProcessor.SaveInDorneno(lstItems);
        // The form's DialogResult is read after SaveInDorneno returns and printed.
        Console.WriteLine("JoinNow closed with " + oProcessor.JoinNowForm.DialogResult);
    }

    /// <summary>A mail item with its metadata and attachments (text files), answering its events.</summary>
    static GroupwiseItem Item(string sSubject, string sFrom, string sTo, string sReceived, params string[] asAttachments)
    {
        XmlDocument xmlMetadata = new XmlDocument();
        xmlMetadata.LoadXml(string.Format("<ITEM><SUBJECT1>{0}</SUBJECT1><EMAIL1>{1}</EMAIL1><EMAIL2>{2}</EMAIL2><RECEIVED_DATE>{3}</RECEIVED_DATE></ITEM>", sSubject, sFrom, sTo, sReceived));
        GroupwiseItem oItem = new GroupwiseItem { ItemMetadata = xmlMetadata };
        for (int i = 0; i < asAttachments.Length; i++)
        {
            // Attachment numbers start at 0 and match the index the SaveAttachment handler uses
            // into asAttachments.
            oItem.Attachments.Add(new Attachment { AttachmentNumber = i, AttachmentName = asAttachments[i] });
        }
        oItem.SaveMailItem += (sender, e) =>
        {
            ProcessEventArgs oArgs = (ProcessEventArgs)e;
            File.WriteAllText(oArgs.FilePath, string.Format("From: {0}\r\nTo: {1}\r\nSubject: {2}\r\nDate: {3:R}\r\n\r\nText of \"{2}\".\r\n", oItem.SenderEmail, oItem.ToEmail, oItem.Subject, oItem.ReceivedDate));
            Console.WriteLine("saved mail \"" + oItem.Subject + "\" to " + oArgs.FilePath);
        };
        oItem.SaveAttachment += (sender, e) =>
        {
            ProcessEventArgs oArgs = (ProcessEventArgs)e;
            // Here FilePath arrives as a folder; the handler joins the attachment name onto it and
            // writes the result back into the args.
            oArgs.FilePath = Path.Combine(oArgs.FilePath, asAttachments[oArgs.AttachmentNo]);
            File.WriteAllText(oArgs.FilePath, "Attachment " + asAttachments[oArgs.AttachmentNo] + " of \"" + oItem.Subject + "\".\r\n");
            Console.WriteLine("saved attachment to " + oArgs.FilePath);
        };
        // Deletion is only logged.
        oItem.DeleteMailItem += (sender, e) => Console.WriteLine("deleted mail \"" + oItem.Subject + "\"");
        return oItem;
    }
}
