using System;
using Dorneno.ObreNix;

/// <summary>
/// Calls the office link as an outside office program does: the environments, the sign-in, the
/// mail-merge data of a stored item, and a file insert and the document books, which meet the
/// link library's licence check.
/// Usage: OfficeLink.exe ITEMKEY FILE
/// </summary>
static class OfficeLink
{
    [STAThread]
    static int Main(string[] args)
    {
        DornenoOfficeFile oLink = new DornenoOfficeFile();
        Console.WriteLine("Environments: " + oLink.Environments);
        Console.WriteLine("Active environment: " + oLink.ActiveEnvironment);
        Console.WriteLine("Signed in: " + (oLink.DornenoDirectServerConnection != null));
        Console.WriteLine("Mail-merge data of " + args[0] + ": " + oLink.GetMailMergeInfoEx(args[0], "DOCUMENT"));

        String sItemKey = String.Empty;
        Console.WriteLine("InsertFile: " + oLink.InsertFile(args[1], ref sItemKey, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty) + ", item key '" + sItemKey + "'");
        Console.WriteLine("GetDocumentBooks: '" + oLink.GetDocumentBooks() + "'");
        return 0;
    }
}
