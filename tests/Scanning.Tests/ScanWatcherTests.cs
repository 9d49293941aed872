/*
 * End-to-end tests of the crawl that turns scanned input (TIFF batches from the scanner, PDFs and
 * DSI lists) into split output, plus the file-rest check and the date sort it uses. Monitor builds
 * a ScanJobMonitor that works on the calling thread, takes files without waiting and treats pages
 * up to complexity 100 as blank. Crawl points a ScanWatcher from the input folder to a fresh
 * output folder, runs one pass, and lists the names of the output files. As the expected names
 * show, output is named batch_part_page, with blank and splitter pages removed.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using Dorneno.Scanning;
using DornenoScanning;
using Xunit;

namespace Scanning.Tests
{
    public class ScanWatcherTests
    {
        static ScanJobMonitor Monitor(string sProcess = "ScanTest")
        {
            // SingleThreaded lets the pass finish before Crawl lists the output, and a delay of 0
            // means freshly written files are taken. ProcessName selects the background-service
            // behaviour tested below.
            return new ScanJobMonitor { SingleThreaded = true, ScanFileMonitorDelaySeconds = 0, ScanBlankPageComplexity = 100, ProcessName = sProcess };
        }

        static string[] Crawl(string sInput, ScanJobMonitor sjm)
        {
            string sOutput = TestPages.NewFolder();
            ScanWatcher sw = new ScanWatcher { InputDirectory = sInput, OutputDirectory = sOutput };
            sw.ScanJobMonitor = sjm;
            // One pass over the input folder, called like an event handler with no sender or
            // arguments.
            sw.LoopThroughDirectory(null, null);
            // Names are sorted so the assertions do not depend on the order the crawl wrote them
            // in; subfolders are included.
            return Directory.GetFiles(sOutput, "*", SearchOption.AllDirectories).Select(Path.GetFileName).OrderBy(s => s).ToArray();
        }

        [Fact]
        public void AScannedBatchLosesItsBlankPageAndIsSplitAtTheSplitterPage()
        {
            // Five pages: Invoice, a blank page, the DORNENO splitter, Delivery and Receipt.
            Environment.SetEnvironmentVariable("TWAINDOTNET_PAGES", TestPages.Feeder(TestPages.Page("Invoice"), TestPages.Page(null),
                TestPages.BarcodePage("DORNENO"), TestPages.Page("Delivery"), TestPages.Page("Receipt")));
            string sScanSource = TestPages.NewFolder();
            TwainDotNet.DSM.Initialize();
            // "%USER%" in the path becomes the current user name, so the batch lands in the
            // "clerk" folder; Single asserts there is just one.
            new DornenoScanningApp { CurrentUserName = "clerk" }.StartScanner(DornenoScanType.DSImageBatch, Path.Combine(sScanSource, "%USER%"), true);
            string sBatch = Path.GetFileNameWithoutExtension(Directory.GetFiles(Path.Combine(sScanSource, "clerk")).Single());

            string[] asOut = Crawl(Path.Combine(sScanSource, "clerk"), Monitor());

            // Part 1 holds Invoice, and part 2 holds Delivery and Receipt, giving _001_001,
            // _002_001 and _002_002. The input folder is left empty afterwards.
            Assert.Equal(new[] { sBatch + "_001_001.tif", sBatch + "_002_001.tif", sBatch + "_002_002.tif" }, asOut);
            Assert.Empty(Directory.GetFiles(Path.Combine(sScanSource, "clerk")));
        }

        [Fact]
        public void AScannedPdfIsSplitIntoOnePagePdfsWithoutTheBlankAndSplitterPages()
        {
            string sInput = TestPages.NewFolder();
            Bitmap[] aPages = { TestPages.Page("Invoice"), TestPages.Page(null), TestPages.BarcodePage("DORNENO"), TestPages.Page("Delivery") };
            // A 600 x 800 page with no margins, with each image placed at 0,0, so every page of
            // the PDF is just the scanned image.
            var doc = new iTextSharp.text.Document(new iTextSharp.text.Rectangle(600, 800), 0, 0, 0, 0);
            iTextSharp.text.pdf.PdfWriter.GetInstance(doc, new FileStream(Path.Combine(sInput, "scan.pdf"), FileMode.Create));
            doc.Open();
            foreach (Bitmap bmp in aPages)
            {
                doc.NewPage();
                var ms = new MemoryStream();
                bmp.Save(ms, ImageFormat.Png);
                var img = iTextSharp.text.Image.GetInstance(ms.ToArray());
                img.SetAbsolutePosition(0, 0);
                doc.Add(img);
                bmp.Dispose();
            }
            doc.Close();

            // Four pages give two one-page PDFs, because the blank and splitter pages are dropped.
            Assert.Equal(new[] { "scan_001_001.pdf", "scan_002_001.pdf" }, Crawl(sInput, Monitor()));
        }

        [Fact]
        public void ADsiFileHandsItsPagesOverAsOneBatchExceptInTheBackgroundService()
        {
            string sInput = TestPages.NewFolder();
            using (Bitmap bmp = TestPages.Page("Letter")) bmp.Save(Path.Combine(sInput, "a.jpg"), ImageFormat.Jpeg);
            using (Bitmap bmp = TestPages.Page(null)) bmp.Save(Path.Combine(sInput, "b.jpg"), ImageFormat.Jpeg);
            // A DSI file lists the images of one batch, one file name per line.
            File.WriteAllLines(Path.Combine(sInput, "batch.DSI"), new[] { "a.jpg", "b.jpg" });

            // Under the background-service process name, the DSI file is left untouched.
            Crawl(sInput, Monitor("DornenoBackgroundService"));
            Assert.True(File.Exists(Path.Combine(sInput, "batch.DSI")));

            Crawl(sInput, Monitor());
            Assert.False(File.Exists(Path.Combine(sInput, "batch.DSI")));
            // Otherwise the DSI file is consumed and becomes a single one-page TIFF in a "batch"
            // folder beside it, because the blank b.jpg is dropped.
            Assert.Equal(new[] { "batch_001_001.tif" }, Directory.GetFiles(Path.Combine(sInput, "batch")).Select(Path.GetFileName));
        }

        [Fact]
        public void AFileIsTakenOnlyOnceItHasRestedForTheDelay()
        {
            string sFile = Path.Combine(TestPages.NewFolder(), "scan.tif");
            File.WriteAllText(sFile, "x");
            // With a one-second delay, a freshly written file is refused; after 1.1 seconds it is
            // accepted, an append makes it fresh again, and a zero delay accepts it at once.
            ProcessCrawlFiles pcf = new ProcessCrawlFiles(TimeSpan.FromSeconds(1));
            Assert.False(pcf.MayProcessFile(sFile));
            System.Threading.Thread.Sleep(1100);
            Assert.True(pcf.MayProcessFile(sFile));
            File.AppendAllText(sFile, "y");
            Assert.False(pcf.MayProcessFile(sFile));
            Assert.True(new ProcessCrawlFiles(TimeSpan.Zero).MayProcessFile(sFile));

            // The watcher keeps to the monitor's delay: a fresh scan stays where it is.
            ScanJobMonitor sjm = Monitor();
            // A 30-second delay makes the crawl produce nothing and leave the scan in place.
            sjm.ScanFileMonitorDelaySeconds = 30;
            Assert.Empty(Crawl(Path.GetDirectoryName(sFile), sjm));
            Assert.True(File.Exists(sFile));
        }

        [Fact]
        public void FilesSortOldestFirst()
        {
            string sFolder = TestPages.NewFolder();
            string[] asFiles = new[] { "a.tif", "b.tif", "c.tif" }.Select(s => Path.Combine(sFolder, s)).ToArray();
            // Ages of 1, 3 and 2 hours put b.tif (3 h) first, then c.tif (2 h), then a.tif (1 h).
            int[] aiAgeHours = { 1, 3, 2 };
            for (int i = 0; i < asFiles.Length; i++)
            {
                File.WriteAllText(asFiles[i], "");
                File.SetLastWriteTime(asFiles[i], DateTime.Now.AddHours(-aiAgeHours[i]));
            }
            Array.Sort(asFiles, new Dorneno.FileComparers.SortFilesByAscendingDate());
            Assert.Equal(new[] { "b.tif", "c.tif", "a.tif" }, asFiles.Select(Path.GetFileName));
        }
    }
}
