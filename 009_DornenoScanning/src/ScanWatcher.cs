/*
 * Watches an input directory for scan files and hands each ready file to the job monitor.
 * Assigning a monitor that is not single-threaded subscribes LoopThroughDirectory to its directory
 * timer. Each tick crawls the root and, if enabled, each cached first-level subdirectory. Files
 * with a .tif extension become MultiPageTiff jobs and .pdf files become ScannedPdf jobs; .DSI
 * files go to ScanBatchCompleted unless the monitor is the background-service process. A file is
 * taken only once ProcessCrawlFiles allows it, and its crawl entry is removed after it is added
 * successfully.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using Dorneno.FileComparers;
using Dorneno.MiraTix;

namespace Dorneno.Scanning
{
    public class ScanWatcher
    {
        private string m_sInputDirectory;
        private string m_sOutputDirectory;
        private ScanJobMonitor m_sjmParent;
        private bool m_bIncludeSubDirectories;
        /// <summary>
        /// Set during a crawl so that a timer tick arriving meanwhile returns at once instead of
        /// crawling the same files in parallel.
        /// </summary>
        protected bool m_bProcessing;
        private string m_sFaxName = string.Empty;

        /// <summary>
        /// Created on first use by MayProcessFile, using the delay read at that moment.
        /// </summary>
        private ProcessCrawlFiles m_CrawlFiles = null;

        private BarcodeConfig m_oBarcodeWatcherConfig;

        /// <summary>
        /// Upper-cased names of the root's subdirectories. The list is built once on the first
        /// crawl and never rebuilt, so directories created later are not crawled.
        /// </summary>
        private List<String> m_lsCachedSubDirNames;

        public string InputDirectory
        {
            get { return DornenoFso.TrimPath(m_sInputDirectory); }
            set { m_sInputDirectory = DornenoFso.TrimPath(value); }
        }

        public string OutputDirectory
        {
            get { return DornenoFso.TrimPath(m_sOutputDirectory); }
            set { m_sOutputDirectory = DornenoFso.TrimPath(value); }
        }

        public ScanJobMonitor ScanJobMonitor
        {
            get { return m_sjmParent; }
            set
            {
                m_sjmParent = value;
                // A single-threaded monitor gets no timer handler, so for it crawling happens only
                // when LoopThroughDirectory is called some other way.
                if (!m_sjmParent.SingleThreaded)
                {
                    m_sjmParent.DirectoryWatchTimer.Elapsed +=
                        new System.Timers.ElapsedEventHandler(this.LoopThroughDirectory);
                }
            }
        }

        public BarcodeConfig BarcodeWatcherConfig
        {
            get { return m_oBarcodeWatcherConfig; }
            set 
            { 
                m_oBarcodeWatcherConfig = value;
                // Empty input and output paths in the config leave the current directories
                // unchanged; the include-subdirectories flag is always copied.
                if(value != null)
                {
                    if(value.InputPath.Length > 0) this.InputDirectory = value.InputPath;
                    if(value.OutputPath.Length > 0) this.OutputDirectory = value.WorkPath;
                    this.IncludeSubDirectories = value.IncludeSubDirectories;
                }
            }
        }

        internal ProcessCrawlFiles CrawlFiles
        {
            get { return m_CrawlFiles; }
        }

        public bool IncludeSubDirectories
        {
            get { return m_bIncludeSubDirectories; }
            set { m_bIncludeSubDirectories = value; }
        }

        private bool LookForScanFilesInRootDirectory
        {
            get
            {
                // With no monitor assigned, root files are scanned.
                return (this.ScanJobMonitor == null || this.ScanJobMonitor.LookForScanFilesInRootDirectory);
            }
        }

        public string FaxName
        {
            get { return m_sFaxName; }
            set { m_sFaxName = value; }
        }

        public virtual void LoopThroughDirectory(object sender, System.Timers.ElapsedEventArgs e)
        {
            try
            {
                if (!m_bProcessing)
                {
                    m_bProcessing = true;
                    CrawlDir(this.InputDirectory, string.Empty);
                    m_bProcessing = false;
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return;
        }

        /// <summary>
        /// The root pass uses an empty relative path. Subdirectory passes get the subdirectory
        /// name, which also marks them as non-root so they do not recurse further.
        /// </summary>
        private bool CrawlDir(string sInputDirectory, string sRelativePath)
        {
            try
            {
                sInputDirectory = DornenoFso.TrimPath(sInputDirectory);
                if (sInputDirectory.Length == 0)
                {
                    return false;
                }
                // The %USER% token is removed, e.g. "C:\Scans\%USER%" becomes "C:\Scans\".
                sInputDirectory = sInputDirectory.Replace("%USER%", string.Empty);
                bool fFirstPass = sRelativePath.Length == 0;
                // On the root pass the directory must exist unless the subdirectory cache is
                // already built; subdirectory passes skip the check.
                if (!fFirstPass || m_lsCachedSubDirNames != null || DornenoFso.DirectoryExists(sInputDirectory))
                {
                    string sOutputDirectory = this.OutputDirectory.Replace("%USER%", string.Empty);
                    // Without a barcode config, output mirrors the subfolder, e.g. subdirectory
                    // SALES writes to the output directory's SALES folder. With a config, every
                    // file uses the output directory itself.
                    if (BarcodeWatcherConfig == null)
                    {
                        // DAD-880
                        sOutputDirectory = DornenoFso.TrimPath(Path.Combine(sOutputDirectory, sRelativePath));
                    }
                    // Root files are skipped only when the monitor says not to look in the root
                    // and there is no barcode config; subdirectory files are always scanned.
                    if (this.LookForScanFilesInRootDirectory || !fFirstPass || this.BarcodeWatcherConfig != null)
                    {
                        string[] asFilenames = DornenoFso.GetFiles(sInputDirectory, "*.??f");
                        if (asFilenames != null && asFilenames.Length > 0)
                        {
                            SortFilesByAscendingDate SfByDateSorter = new SortFilesByAscendingDate();
                            // Oldest files are processed first.
                            Array.Sort(asFilenames, SfByDateSorter);

                            for (int i = 0; i < asFilenames.Length; i++)
                            {
                                string sFile = asFilenames[i];
                                string sExtension = Path.GetExtension(sFile);
                                // The lookup gives 0 for ".tif" and 4 for ".pdf", ignoring case,
                                // and -1 for other matches of the pattern such as ".rtf".
                                int iExtension = ".tif.pdf".IndexOf(sExtension, StringComparison.OrdinalIgnoreCase);
                                if (iExtension >= 0 && MayProcessFile(sFile))
                                {
                                    if (iExtension == 0)
                                    {
                                        MultiPageTiff mp = new MultiPageTiff(asFilenames[i]);
                                        // A file that fails to be added keeps its crawl entry and
                                        // is offered to MayProcessFile again on later crawls.
                                        if (mp.AddToJobMonitor(sOutputDirectory, this.FaxName, this.ScanJobMonitor, this.BarcodeWatcherConfig))
                                        {
                                            this.RemoveCrawlFile(asFilenames[i]);
                                        }
                                    }
                                    else
                                    {
                                        ScannedPdf sp = new ScannedPdf(asFilenames[i]);
                                        if (sp.AddToJobMonitor(sOutputDirectory, this.FaxName, this.ScanJobMonitor, this.BarcodeWatcherConfig))
                                        {
                                            this.RemoveCrawlFile(asFilenames[i]);
                                        }
                                    }
                                }
                            }
                        }
                        // .DSI batch files are handled only when the monitor's process name
                        // differs, ignoring case, from the background-service name.
                        if (String.Compare(this.ScanJobMonitor.ProcessName, "DornenoBackgroundService", true) != 0)
                        {
                            asFilenames = DornenoFso.GetFiles(sInputDirectory, "*.DSI");
                            if (asFilenames != null && asFilenames.Length > 0)
                            {
                                SortFilesByAscendingDate SfByDateSorter = new SortFilesByAscendingDate();
                                Array.Sort(asFilenames, SfByDateSorter);

                                foreach (string sFile in asFilenames)
                                {
                                    // DAD-503 support MPS (MiraTixSoap.RetrieveDocument)
                                    if (MayProcessFile(sFile))
                                    {
                                        this.ScanJobMonitor.ScanBatchCompleted(sFile, this.BarcodeWatcherConfig);
                                    }
                                }
                            }
                        }
                    }

                    // Only the root pass visits subdirectories, so recursion goes one level deep.
                    // Only a root pass with subdirectories enabled returns true; every other pass
                    // returns false.
                    if (this.IncludeSubDirectories && fFirstPass)
                    {
                        if (m_lsCachedSubDirNames == null)
                        {
                            //sub folders from scansource directory are cached to avoid performance issues
                            InitializeCachedSubDirNames(sInputDirectory);
                        }
                        // The cached names are upper-case, so the combined path and the relative
                        // output path use the upper-cased name.
                        foreach (string sDirName in m_lsCachedSubDirNames)
                        {
                            this.CrawlDir(Path.Combine(sInputDirectory, sDirName), sDirName);
                        }
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        private void InitializeCachedSubDirNames(string sScansourceRootDirectory)
        {
            m_lsCachedSubDirNames = new List<String>();
            string sDirectoryNamesToExclude = GetExcludedDirectories();

            string[] asSubDirs = DornenoFso.GetDirectories(sScansourceRootDirectory, false);
            if (asSubDirs != null && asSubDirs.Length > 0)
            {
                for (int i = 0; i < asSubDirs.Length; i++)
                {
                    string sSubDirName = Path.GetFileName(asSubDirs[i]).ToUpper();
                    // The exclusion list is wrapped in bars so whole names match, e.g. setting
                    // "temp|Archive" becomes "|TEMP|ARCHIVE|". That excludes ARCHIVE but not ARCH.
                    if (sDirectoryNamesToExclude.IndexOf("|" + sSubDirName + "|") < 0)
                    {
                        m_lsCachedSubDirNames.Add(sSubDirName);
                    }
                }
            }
        }

        private string GetExcludedDirectories()
        {
            // A missing setting becomes an empty list, which excludes nothing.
            string sDirectoryNamesToExclude = m_sjmParent.Configuration["ExcludedScansourceSubDirs"];
            if (sDirectoryNamesToExclude == null)
            {
                sDirectoryNamesToExclude = string.Empty;
            }
            sDirectoryNamesToExclude = sDirectoryNamesToExclude.ToUpper();
            if (sDirectoryNamesToExclude.Length > 0)
            {
                if (!sDirectoryNamesToExclude.StartsWith("|"))
                {
                    sDirectoryNamesToExclude = "|" + sDirectoryNamesToExclude;
                }
                if (!sDirectoryNamesToExclude.EndsWith("|"))
                {
                    sDirectoryNamesToExclude += "|";
                }
            }
            return sDirectoryNamesToExclude;
        }

        private bool MayProcessFile(string sFile)
        {
            if (m_CrawlFiles == null)
            {
                // The delay is read only when the tracker is first created: 30 seconds without a
                // monitor, otherwise the monitor's setting.
                int iDelay = m_sjmParent == null ? 30 : m_sjmParent.ScanFileMonitorDelaySeconds;
                m_CrawlFiles = new ProcessCrawlFiles(new TimeSpan(0, 0, iDelay));
            }
            return (m_CrawlFiles.MayProcessFile(sFile));
        }

        private void RemoveCrawlFile(string sFile)
        {
            if (m_CrawlFiles != null)
            {
                m_CrawlFiles.RemoveCrawlFile(sFile);
            }
        }
    }
}
