using System;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Outlook = Microsoft.Office.Interop.Outlook;

/// <summary>
/// Plays Outlook for the toolbar add-in: an Outlook application whose Inbox holds one received
/// mail, selected in the explorer, loads the add-in through its entry point as Outlook does, and
/// then does what the user asks with the add-in's buttons, printing what it sees.
/// Usage: OUTLOOK.exe save|send|attach|none
///   save   selects the received mail and clicks "Save with JOIN Now"
///   send   opens a new mail to a recipient and clicks "Send &amp; Save"
///   attach opens a new mail and clicks "Attach"
///   none   clears the selection and clicks "Save with JOIN Now"
/// </summary>
static class OutlookToolbarHost
{
    [STAThread]
    static int Main(string[] args)
    {
        Outlook.Application oOutlook = new Outlook.Application();
        Outlook.Explorer oExplorer = oOutlook.ActiveExplorer();
        Outlook.MailItem oReceived = (Outlook.MailItem)oOutlook.CreateItem(Outlook.OlItemType.olMailItem);
        oReceived.Subject = "Quarterly figures";
        oReceived.SenderName = "Anna Smit";
        oReceived.SenderEmailAddress = "anna.smit@example.org";
        oReceived.Recipients.Add("team@example.org");
        oReceived.Recipients.Add("boss@example.org").Type = 2;
        oReceived.Body = "The figures of the quarter are attached.";
        oReceived.ReceivedTime = oReceived.SentOn = DateTime.Now.AddHours(-1);
        oReceived.Move(oExplorer.CurrentFolder);
        if (args[0] != "none")
            oExplorer.AddToSelection(oReceived);

        Array aCustom = new object[0];
        TorleVia.Connect oAddIn = new TorleVia.Connect();
        oAddIn.OnConnection(oOutlook, Extensibility.ext_ConnectMode.ext_cm_Startup, null, ref aCustom);
        oAddIn.OnStartupComplete(ref aCustom);
        Print("explorer", oExplorer.CommandBars);

        if (args[0] == "save" || args[0] == "none")
        {
            Click(oExplorer.CommandBars["Dorneno"], "Save with JOIN Now");
        }
        else
        {
            Outlook.MailItem oNew = (Outlook.MailItem)oOutlook.CreateItem(Outlook.OlItemType.olMailItem);
            oNew.Subject = "Contract for review";
            oNew.Recipients.Add("lawyer@example.org");
            oNew.Body = "Please review the contract.";
            oNew.Display();
            Outlook.Inspector oInspector = oOutlook.ActiveInspector();
            Print("inspector \"" + oInspector.Caption + "\"", oInspector.CommandBars);
            Click(oInspector.CommandBars["Standard"], args[0] == "send" ? "Send & Save" : "Attach");
            Console.WriteLine("mail sent: " + oNew.Sent + "; Sent Items holds " + oOutlook.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Count);
            for (int i = 1; i <= oNew.Attachments.Count; i++)
                Console.WriteLine("attachment " + i + ": " + oNew.Attachments[i].DisplayName + " (" + oNew.Attachments[i].Size + " bytes)");
        }
        Console.WriteLine("Inbox holds " + oExplorer.CurrentFolder.Items.Count + " item(s)");

        oAddIn.OnBeginShutdown(ref aCustom);
        oAddIn.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, ref aCustom);
        Console.WriteLine("explorer after disconnection: toolbars " + string.Join(", ", oExplorer.CommandBars.Cast<CommandBar>().Select(b => b.Name)));
        return 0;
    }

    static void Print(string sWindow, CommandBars oBars)
    {
        foreach (CommandBar oBar in oBars)
            foreach (CommandBarControl oControl in oBar.Controls)
                Console.WriteLine(sWindow + ": toolbar " + oBar.Name + " has button \"" + oControl.Caption + "\"");
    }

    static void Click(CommandBar oBar, string sCaption)
    {
        Console.WriteLine("click \"" + sCaption + "\"");
        ((CommandBarButton)oBar.Controls[sCaption]).Execute();
    }
}
