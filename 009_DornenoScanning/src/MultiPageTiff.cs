using System;
using System.Diagnostics;
using System.IO;

namespace Dorneno.Scanning
{
    /// <summary>
    /// A scanned (multi-page) TIFF file that becomes one scan job.
    /// </summary>
    public class MultiPageTiff
    {
        private string m_sFile;

        public MultiPageTiff(string sFile)
        {
            m_sFile = sFile;
        }

        /// <summary>
        /// Loads every page (empty pages are found here already, by the monitor's thresholds),
        /// hands the job to the monitor and removes the file when the job is done. The job is
        /// named after the fax, else after the file.
        /// </summary>
        public bool AddToJobMonitor(string sOutputDirectory, string sFaxName, ScanJobMonitor sjm, BarcodeConfig oConfig)
        {
            ScanJob job = new ScanJob(sjm, String.IsNullOrEmpty(sFaxName) ? Path.GetFileNameWithoutExtension(m_sFile) : sFaxName, sOutputDirectory, oConfig);
            Imaging img = new Imaging();
            sjm.SetImagingConfiguration(ref img);
            try
            {
                if (!img.BitmapOpen(m_sFile, true, ColorType.Auto))
                {
                    return false;
                }
                for (int i = 0; i < img.PageCount; i++)
                {
                    ScanPage page = new ScanPage();
                    page.ScanJob = job;
                    page.SourcePageNumber = i + 1;
                    job.Pages.Add(page);
                    if (!page.AddImage(img, i) && !page.IsEmptyPage)
                    {
                        job.Dispose();
                        return false;
                    }
                }
            }
            finally
            {
                img.BitmapClose();
            }
            if (sjm.AddJob(job))
            {
                File.Delete(m_sFile);
                return true;
            }
            return false;
        }
    }
}
