// Example: a host of the file transfer library (TelreNor.clsFileTransfer), as a COM host drives it:
// it creates the object for a server, sets the protocol and paths, and calls one job.
using System;
using System.IO;
using TelreNor;

internal static class Program
{
    private const string Usage = @"FileTransfer SERVER upload share|webdav|soap LOCAL SERVERPATH [BACKUP]
FileTransfer SERVER download share|webdav|soap SERVERPATH LOCAL [old]
FileTransfer SERVER lock|unlock USER ITEMKEY
FileTransfer SERVER retryunlock
SERVER is host:port of the DDC server (WebDAV folder http://SERVER/webdav/); for webdav, SERVERPATH
and BACKUP are URLs in that folder; for share, they are file paths.";

    [STAThread]
    private static int Main(string[] args)
    {
        // Fewer than two arguments prints the usage and returns 2, apart from the 1 that a failed
        // transfer returns.
        if (args.Length < 2)
        {
            Console.Error.WriteLine(Usage);
            return 2;
        }
        string sServer = args[0], sJob = args[1];
        switch (sJob)
        {
            // Needs no server object: it calls the static retry and reports how many locks the
            // registry list still holds.
            case "retryunlock":
                clsFileTransfer.RetryUnlockFiles();
                Console.WriteLine("locks still to release: " + RegLock.GetListFromRegistry().Count);
                return 0;
            case "lock":
            case "unlock":
                // Locking needs no paths, so both are empty; args[2] is the user and args[3] the
                // item key.
                clsFileTransfer oLock = new clsFileTransfer(string.Empty, string.Empty, sServer, false);
                object oResult = sJob == "lock" ? (object)oLock.LockFile(args[2], args[3], string.Empty) : oLock.UnlockFile(args[2], args[3], string.Empty);
                Console.WriteLine(sJob + ": \"" + oResult + "\"; locks still to release: " + RegLock.GetListFromRegistry().Count);
                return 0;
        }

        bool bUpload = sJob == "upload";
        // The two paths swap places by direction: upload reads LOCAL from args[3], download reads
        // it from args[4], as in the usage.
        string sLocal = bUpload ? args[3] : args[4], sServerPath = bUpload ? args[4] : args[3];
        clsFileTransfer oTransfer = new clsFileTransfer(sServerPath, sLocal, sServer, false);
        oTransfer.WebDAV = "http://" + sServer + "/webdav/";
        // Any protocol word other than share or webdav selects SOAP.
        oTransfer.TransferProtocol = args[2] == "share" ? clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap
            : args[2] == "webdav" ? clsDDCCommand.DDCFileTransferProtocol.DDCWebDAV : clsDDCCommand.DDCFileTransferProtocol.DDCSoap;

        clsDDCCommand oCommand = new clsDDCCommand();
        oCommand.CommandType = clsDDCCommand.DDCCommandType.TYPE_EDIT;
        oCommand.LocalPath = sLocal;
        oCommand.UserName = Environment.UserName;
        oCommand.ServerName = sServer;
        // Only a share path can be checked on disk; for webdav and soap no ServerTime is set.
        if (args[2] == "share" && File.Exists(sServerPath))
        {
            // The time of the server's copy, by which a newer local copy is found.
            oCommand.ServerTime = File.GetLastWriteTime(sServerPath).ToString("yyyy:M:d:H:m:s");
        }
        oTransfer.DDCCommand = oCommand;
        oTransfer.ShowInterface(true);

        bool bDone;
        if (bUpload)
        {
            // A sixth argument is the backup path; without one an empty string is passed.
            bDone = oTransfer.Upload(args.Length > 5 ? args[5] : string.Empty);
        }
        else
        {
            // Only the exact sixth argument old fetches the old version; anything else downloads
            // the current one.
            bDone = args.Length > 5 && args[5] == "old" ? oTransfer.DownloadOldVersion() : oTransfer.Download();
        }
        // ClientPath is read after the transfer, so it shows the local path the object ended with.
        Console.WriteLine(sJob + (bDone ? " done: " : " failed: ") + sServerPath + (bUpload ? " <- " : " -> ") + oTransfer.ClientPath);
        return bDone ? 0 : 1;
    }
}
