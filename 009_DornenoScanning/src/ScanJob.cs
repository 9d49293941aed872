using System;
using System.Collections.Generic;
using System.IO;
using Dorneno.MiraTix;

namespace Dorneno.Scanning
{
    /// <summary>
    /// The pages of one scanned file or batch. Processing splits it into documents at splitter
    /// pages (which are left out, as are empty pages) and writes each page as
    /// "NAME_DDD_PPP.tif" (".pdf" for PDF pages) into the output folder, D the document number.
    /// </summary>
    public class ScanJob : IDisposable
    {
        private List<ScanPage> m_lPages = new List<ScanPage>();
        private List<string> m_lWrittenFiles = new List<string>();
        private PerfStat m_psPerfStats = new PerfStat();
        private string m_sTempFolder;

        public ScanJob(ScanJobMonitor sjm, string sName, string sOutputDirectory, BarcodeConfig oConfig)
        {
            ScanJobMonitor = sjm;
            Name = sName;
            OutputDirectory = sOutputDirectory;
            BarcodeWatcherConfig = oConfig;
            m_sTempFolder = Path.Combine(Path.GetTempPath(), "DornenoScanJob");
        }

        public string Name { get; private set; }
        public string OutputDirectory { get; private set; }
        public ScanJobMonitor ScanJobMonitor { get; private set; }
        public BarcodeConfig BarcodeWatcherConfig { get; private set; }
        public bool SuppressProcessing { get; set; }
        public bool DisableBarcodeDetection { get; set; }
        public bool DetectQRSplitterPages { get; set; }
        public DornenoPDFFile PdfFile { get; set; }
        public PerfStat PerfStats { get { return m_psPerfStats; } }
        public List<ScanPage> Pages { get { return m_lPages; } }
        public List<string> WrittenFiles { get { return m_lWrittenFiles; } }

        /// <summary>
        /// A new name in the job's temp folder; the file itself is not made, so that a page file
        /// can be moved there.
        /// </summary>
        public string GetTempFileName()
        {
            Directory.CreateDirectory(m_sTempFolder);
            return Path.Combine(m_sTempFolder, "~DD" + Guid.NewGuid().ToString("N") + ".dstmp");
        }

        public bool Process()
        {
            Directory.CreateDirectory(OutputDirectory);
            bool bOk = true;
            int iDocument = 1, iPageInDocument = 0;
            for (int i = 0; i < m_lPages.Count; i++)
            {
                ScanPage page = m_lPages[i];
                // A page found empty on loading has no image left to process.
                if (page.HasImage)
                {
                    page.ProcessPage(i);
                }
                if (page.IsSplitterBarcode || page.IsSubSplitterBarcode)
                {
                    if (iPageInDocument > 0)
                    {
                        iDocument++;
                        iPageInDocument = 0;
                    }
                    page.ClearPage();
                    continue;
                }
                if (page.IsEmptyPage)
                {
                    page.ClearPage();
                    continue;
                }
                iPageInDocument++;
                string sFile = Path.Combine(OutputDirectory, String.Format("{0}_{1:000}_{2:000}{3}", Name, iDocument, iPageInDocument,
                    page.ColorType == ColorType.Pdf ? ".pdf" : ".tif"));
                if (page.WritePage(sFile))
                {
                    m_lWrittenFiles.Add(sFile);
                }
                else
                {
                    bOk = false;
                }
            }
            m_psPerfStats.Scans++;
            m_psPerfStats.Pages += m_lPages.Count;
            return bOk;
        }

        public void Dispose()
        {
            foreach (ScanPage page in m_lPages)
            {
                page.Dispose();
            }
            if (PdfFile != null)
            {
                PdfFile.Dispose();
            }
        }
    }
}
