using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;
using System.IO;

namespace Dorneno.Scanning
{
    /// <summary>
    /// Drives the scan watchers with its timer and processes the scan jobs they hand over: each
    /// page is processed, the batch is split at splitter pages and the pages are written out.
    /// </summary>
    public class ScanJobMonitor
    {
        private System.Timers.Timer m_tmrDirectoryWatch = new System.Timers.Timer(5000);

        public ScanJobMonitor()
        {
            ScanFileMonitorDelaySeconds = 30;
            LookForScanFilesInRootDirectory = true;
            ProcessName = Process.GetCurrentProcess().ProcessName;
            Configuration = new NameValueCollection();
            ScanProfiles = new List<BarcodeConfig>();
        }

        /// <summary>
        /// A single-threaded monitor has no timer: its owner calls the watchers itself.
        /// </summary>
        public bool SingleThreaded { get; set; }

        public System.Timers.Timer DirectoryWatchTimer
        {
            get { return m_tmrDirectoryWatch; }
        }

        public bool LookForScanFilesInRootDirectory { get; set; }

        public string ProcessName { get; set; }

        public NameValueCollection Configuration { get; private set; }

        public int ScanFileMonitorDelaySeconds { get; set; }

        /// <summary>
        /// Blank-page thresholds (complexity) for bitonal/gray and for colour pages; 0 is off.
        /// </summary>
        public int ScanBlankPageComplexity { get; set; }

        public int ScanBlankPageComplexityColor { get; set; }

        /// <summary>
        /// The registered scan profiles, against which a barcode without a config is checked.
        /// </summary>
        public List<BarcodeConfig> ScanProfiles { get; private set; }

        public void SetImagingConfiguration(ref Imaging img)
        {
            img.MaxEmptyPageComplexity = ScanBlankPageComplexity;
            img.MaxEmptyPageComplexityColor = ScanBlankPageComplexityColor;
        }

        public bool IsValidBarcode(string sBarcode, BarcodeConfig oConfig)
        {
            if (oConfig != null)
            {
                return oConfig.IsValidBarcode(sBarcode);
            }
            foreach (BarcodeConfig oProfile in ScanProfiles)
            {
                if (oProfile.IsValidBarcode(sBarcode))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// A .DSI file lists the page image files of one finished batch, one a line, beside it.
        /// They become one job, written to the config's work folder or else to a folder named
        /// after the batch; the .DSI file is removed once the job is done.
        /// </summary>
        public void ScanBatchCompleted(string sDsiFile, BarcodeConfig oConfig)
        {
            try
            {
                string sFolder = Path.GetDirectoryName(sDsiFile);
                string sOutput = oConfig != null && oConfig.WorkPath.Length > 0 ? oConfig.WorkPath :
                    Path.Combine(sFolder, Path.GetFileNameWithoutExtension(sDsiFile));
                ScanJob job = new ScanJob(this, Path.GetFileNameWithoutExtension(sDsiFile), sOutput, oConfig);
                foreach (string sLine in File.ReadAllLines(sDsiFile))
                {
                    if (sLine.Trim().Length > 0)
                    {
                        ScanPage page = new ScanPage();
                        page.ScanJob = job;
                        page.SourcePageNumber = job.Pages.Count + 1;
                        if (page.AddPageImageFile(Path.Combine(sFolder, sLine.Trim()), 0))
                        {
                            job.Pages.Add(page);
                        }
                    }
                }
                if (AddJob(job))
                {
                    File.Delete(sDsiFile);
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
        }

        /// <summary>
        /// Processes a job at once; true when every page that is kept was written.
        /// </summary>
        public bool AddJob(ScanJob job)
        {
            bool bOk = job.Process();
            Trace.WriteLine("Scan job " + job.Name + ": " + job.Pages.Count + " pages, " + job.WrittenFiles.Count + " written" + (bOk ? "" : ", failed"));
            job.Dispose();
            return bOk;
        }
    }
}
