/*
 * Turns a scanned PDF into a scan job: each page is saved as its own one-page PDF and attached as
 * a job page, then the job goes to the monitor; the source file is deleted only if the monitor
 * accepts it.
 */
using System;
using System.IO;
using Dorneno.MiraTix;

namespace Dorneno.Scanning
{
    /// <summary>
    /// A scanned PDF file that becomes one scan job; each page is kept as a one-page PDF.
    /// </summary>
    public class ScannedPdf
    {
        private string m_sFile;

        public ScannedPdf(string sFile)
        {
            m_sFile = sFile;
        }

        public bool AddToJobMonitor(string sOutputDirectory, string sFaxName, ScanJobMonitor sjm, BarcodeConfig oConfig)
        {
            // A null or empty fax name falls back to the file name, so scan.pdf gives the job name
            // scan.
            ScanJob job = new ScanJob(sjm, String.IsNullOrEmpty(sFaxName) ? Path.GetFileNameWithoutExtension(m_sFile) : sFaxName, sOutputDirectory, oConfig);
            job.PdfFile = new DornenoPDFFile(m_sFile);
            for (int i = 1; i <= job.PdfFile.Pages; i++)
            {
                string sPageFile = Path.ChangeExtension(job.GetTempFileName(), ".pdf");
                ScanPage page = new ScanPage();
                page.ScanJob = job;
                page.SourcePageNumber = i;
                job.Pages.Add(page);
                // A failed extraction or image add disposes the whole job and returns false,
                // keeping the source file.
                if (!job.PdfFile.ExtractAndSavePdfPage(i, sPageFile) || !page.AddPageImageFile(sPageFile, 0))
                {
                    job.Dispose();
                    return false;
                }
            }
            bool bOk = job.PdfFile.Pages > 0 && sjm.AddJob(job);
            if (bOk)
            {
                File.Delete(m_sFile);
            }
            return bOk;
        }
    }
}
