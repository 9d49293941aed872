// Plays the background service that takes the scan files from a user's folder of the scanner
// program (%TEMP%/AlteTixScanSource/USER): a
// scan job monitor and a scan watcher over SCANFOLDER, run for SECONDS, write to OUTFOLDER.
// The blank-page thresholds come from the server of the DornenoDirect environment.
using System;
using System.Diagnostics;
using System.IO;
using Dorneno.Scanning;
using Microsoft.VisualBasic;

static class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.Error.WriteLine("usage: ScanService.exe SCANFOLDER OUTFOLDER [SECONDS]");
            return 2;
        }
        Trace.Listeners.Add(new ConsoleTraceListener());
        DornenoScanning.Upload.ServerLocation = Interaction.GetSetting("DornenoDirect", "Config", "ServerLocation", "");
        var server = DornenoScanning.Upload.CreateServer();
        var monitor = new ScanJobMonitor { ProcessName = "DornenoBackgroundService", ScanFileMonitorDelaySeconds = 1 };
        if (server != null && DornenoScanning.Upload.AuthenticateServer(ref server))
        {
            monitor.ScanBlankPageComplexity = server.GetBlankPageComplexity();
            monitor.ScanBlankPageComplexityColor = server.GetBlankPageComplexityColor();
        }
        Console.WriteLine("blank-page complexity: " + monitor.ScanBlankPageComplexity + " (colour " + monitor.ScanBlankPageComplexityColor + ")");

        Directory.CreateDirectory(args[1]);
        var watcher = new ScanWatcher { InputDirectory = args[0], OutputDirectory = args[1] };
        watcher.ScanJobMonitor = monitor;
        monitor.DirectoryWatchTimer.Interval = 1000;
        monitor.DirectoryWatchTimer.Start();
        System.Threading.Thread.Sleep(1000 * (args.Length > 2 ? int.Parse(args[2]) : 10));
        monitor.DirectoryWatchTimer.Stop();

        foreach (string file in Directory.GetFiles(args[1], "*", SearchOption.AllDirectories))
            Console.WriteLine(file);
        return 0;
    }
}
