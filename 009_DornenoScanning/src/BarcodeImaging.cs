using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using Dorneno.MiraTix;
using ZXing;

namespace Dorneno.Scanning
{
    /// <summary>
    /// Reads the barcodes of a page through ZXing. The settings are shared by the process, so a
    /// caller sets each of them before a scan.
    /// </summary>
    public static class BarcodeImaging
    {
        /// <summary>
        /// DataMatrix stands for the 2D codes: DataMatrix and QR.
        /// </summary>
        [Flags]
        public enum BarcodeType
        {
            None = 0,
            Code128 = 1,
            Code39 = 2,
            DataMatrix = 4
        }

        public static BarcodeType FullScanBarcodeTypes { get; set; } = BarcodeType.Code128;

        /// <summary>
        /// A quick scan tries less hard (no rotated or harder reading).
        /// </summary>
        public static bool QuickScan { get; set; }

        /// <summary>
        /// Removes single dark pixels (no dark neighbour) before a page is read.
        /// </summary>
        public static bool ImageDespeckle { get; set; }

        /// <summary>
        /// Reading only given zones of a page is not offered: the whole page is always read.
        /// </summary>
        public static bool UseBarcodeZones { get; set; }

        /// <summary>
        /// "Color" renders a PDF page whose image can't be read in colour.
        /// </summary>
        public static string PDFReadingType { get; set; }

        /// <summary>
        /// Scans the first page of an image file or of a PDF (its images, or the page rendered
        /// when an image can't be read).
        /// </summary>
        public static void ScanFirstPage(ref ArrayList alBarcodes, string sFile)
        {
            byte[] abHead = new byte[4];
            using (FileStream fs = File.OpenRead(sFile))
            {
                fs.Read(abHead, 0, 4);
            }
            if (Encoding.ASCII.GetString(abHead) != "%PDF")
            {
                using (Bitmap bmp = new Bitmap(sFile))
                {
                    FullScanPage(ref alBarcodes, bmp, 1);
                }
                return;
            }
            System.Drawing.Image[] aImages;
            StringBuilder sbText;
            bool bColor;
            if (!DornenoPDFGetContent.GetPdfPageContent(sFile, 1, PdfContentType.Complete, out aImages, out sbText, out bColor) || aImages == null)
            {
                return;
            }
            foreach (System.Drawing.Image img in aImages)
            {
                if (img == null)
                {
                    MemoryStream ms = DornenoPDFFile.ConvertUnsupportedPageImage(sFile, PDFReadingType == "Color");
                    if (ms != null)
                    {
                        using (Bitmap bmp = new Bitmap(ms))
                        {
                            FullScanPage(ref alBarcodes, bmp, 1);
                        }
                    }
                    continue;
                }
                using (Bitmap bmp = new Bitmap(img))
                {
                    FullScanPage(ref alBarcodes, bmp, 1);
                }
                img.Dispose();
            }
        }

        /// <summary>
        /// Adds each barcode value found on the page that is not in the list yet. ZXing chooses
        /// its own scan lines, so iNumScans is not needed.
        /// </summary>
        public static void FullScanPage(ref ArrayList alBarcodes, Bitmap bmp, int iNumScans)
        {
            List<BarcodeFormat> lFormats = new List<BarcodeFormat>();
            if ((FullScanBarcodeTypes & BarcodeType.Code128) != 0) lFormats.Add(BarcodeFormat.CODE_128);
            if ((FullScanBarcodeTypes & BarcodeType.Code39) != 0) lFormats.Add(BarcodeFormat.CODE_39);
            if ((FullScanBarcodeTypes & BarcodeType.DataMatrix) != 0)
            {
                lFormats.Add(BarcodeFormat.DATA_MATRIX);
                lFormats.Add(BarcodeFormat.QR_CODE);
            }
            BarcodeReader reader = new BarcodeReader();
            reader.AutoRotate = !QuickScan;
            reader.Options.TryHarder = !QuickScan;
            reader.Options.PossibleFormats = lFormats;
            Result[] aResults;
            if (ImageDespeckle)
            {
                using (Bitmap bmpClean = Despeckle(bmp))
                {
                    aResults = reader.DecodeMultiple(bmpClean);
                }
            }
            else
            {
                aResults = reader.DecodeMultiple(bmp);
            }
            if (aResults == null)
            {
                return;
            }
            foreach (Result r in aResults)
            {
                if (!alBarcodes.Contains(r.Text))
                {
                    alBarcodes.Add(r.Text);
                }
            }
        }

        private static Bitmap Despeckle(Bitmap bmp)
        {
            int iWidth = bmp.Width, iHeight = bmp.Height;
            bool[] abDark = new bool[iWidth * iHeight];
            for (int y = 0; y < iHeight; y++)
                for (int x = 0; x < iWidth; x++)
                    abDark[y * iWidth + x] = bmp.GetPixel(x, y).GetBrightness() < 0.5f;
            Bitmap bmpClean = new Bitmap(iWidth, iHeight);
            for (int y = 0; y < iHeight; y++)
            {
                for (int x = 0; x < iWidth; x++)
                {
                    bool bKeep = false;
                    for (int dy = -1; dy <= 1 && !bKeep && abDark[y * iWidth + x]; dy++)
                        for (int dx = -1; dx <= 1 && !bKeep; dx++)
                            bKeep = (dx != 0 || dy != 0) && x + dx >= 0 && x + dx < iWidth && y + dy >= 0 && y + dy < iHeight && abDark[(y + dy) * iWidth + x + dx];
                    bmpClean.SetPixel(x, y, bKeep ? Color.Black : Color.White);
                }
            }
            return bmpClean;
        }
    }
}
