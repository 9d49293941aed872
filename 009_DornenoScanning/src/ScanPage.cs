/*
 * Holds one scanned page of a scan job, whose pixels sit either in an in-memory Bitmap, in a temp
 * file, or both. The page is filled by AddImage or AddPageImageFile. ProcessPage then sets the
 * color type and detects barcodes, which also sets the splitter, QR and empty flags. WritePage
 * writes the page to its output file and then clears the bitmap and temp file. The Image property
 * moves pixels between disk and memory: reading reloads the temp file, setting deletes it, and
 * Flush saves to a temp BMP and frees memory. Pages of color type Pdf live as a temp pdf and are
 * judged empty by their extracted text and images.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Diagnostics;
using Dorneno.MiraTix;
using Dorneno.FileComparers;
using System.Drawing.Imaging;
using System.Text;
using System.Drawing.Printing;

namespace Dorneno.Scanning
{
    public class ScanPage : IDisposable
    {
        /// <summary>
        /// Holds the whole decoded QR text including its |QR or |QRS suffix; an empty string means
        /// no QR key, and IsValidBarcode switches to scan-profile validation once this is
        /// non-empty.
        /// </summary>
        private string m_sQRCodeKey = string.Empty;

        // DAD-1046
        private ColorType m_ctColorType = ColorType.Invalid;
        /// <summary>
        /// Assigned only after WritePage reports a successful write, so it stays empty for pages
        /// that were skipped or failed.
        /// </summary>
        private string m_sOutputFile = string.Empty;
        /// <summary>
        /// Stays -1 until assigned; WritePage needs it to be 1 or more to use the job's pdf, and
        /// the blank-page check and PDF complexity trace need it above 0.
        /// </summary>
        int m_iSourcePageNumber = -1;

        private ScanJob m_sjParent;

        /// <summary>
        /// May be null while the pixels are held only in the temp file; the Image getter reloads it
        /// from there on demand.
        /// </summary>
        private Bitmap m_bmpImage;
        private bool m_bIsEmptyPage;
        private bool m_bIsSplitterPage;
        private bool m_bIsSubSplitterPage;
        private bool m_bPageIsWrittenToOutput;

        /// <summary>
        /// Path of the page's temp copy: a BMP written by Flush, an uncompressed save of an 8-bit
        /// page, an input file moved in, or a temp pdf. Null means no temp copy.
        /// </summary>
        private string m_sTempImageFile;
        private BarcodeConfig m_oBarcodeWatcherConfig;
        private string[] m_asBarcodes;
        /// <summary>
        /// Static, so the BMP encoder lookup is done once and shared by every page.
        /// </summary>
        private static ImageCodecInfo m_iciBmpCodec;
        /// <summary>
        /// The arrays below are filled together by GetPdfPageContent from the temp pdf and are only
        /// used for Pdf pages.
        /// </summary>
        Image[] m_aPdfImages = null;
        StringBuilder m_sbPdfText = null;
        bool m_bPdfColorImage = false;
        /// <summary>
        /// Captured from the source page in AddImage and handed to SaveWindowsBitmap when the page
        /// is written.
        /// </summary>
        bool m_bJpegCompressedTiff = false;
        /// <summary>
        /// Once set, this page is treated as empty, and the empty-page trace is skipped for it.
        /// </summary>
        bool m_bPageLoadError = false;

        /// <summary>
        /// Returns false if the Image can't be set
        /// </summary>
        public bool AddImage(Imaging img, int iPage)
        {
            // Success is reported only when a temp file or a flushed bitmap actually holds the
            // page.
            bool fImageSet = false;
            // The trace prefix uses the 1-based page number, e.g. iPage 2 gives "Page 3: ". A
            // negative iPage gives no prefix.
            string sMessagePrefix = iPage >= 0 ? "Page " + (iPage + 1) + ": " : string.Empty;

            // A negative iPage means the Imaging object is used without locking a page, so no lock
            // is taken and none is released below.
            if (iPage < 0 || img.BitmapPageLock(iPage))
            {
                // An 8-bit page that reports complexity 0 is flagged as a load error. The flag is
                // never reset, so this page counts as empty from then on.
                if (img.BitmapPageGetBPP() == 8 && iPage >= 0 && img.BitmapComplexity == 0)
                {
                    Trace.WriteLine("Possible page load error (complexity 0 detected for 8-bit color tiff page).");
                    m_bPageLoadError = true;
                }
                if (!m_bPageLoadError && !img.BitmapIsEmptyPage)
                {
                    // 8-bit pages are saved straight to a new temp file without building a Bitmap.
                    // DisposeImage(true) first drops any earlier bitmap and temp file so the new
                    // name replaces them.
                    if (img.BitmapPageGetBPP() == 8)
                    {
                        // DAD-1191: 8-bpp color images get written as-is (no compression) to temp bitmap file
                        DisposeImage(true);
                        m_sTempImageFile = NewBitmapFileName;
                        if (img.BitmapSavePage(m_sTempImageFile, true) != ColorType.Invalid)
                        {
                            ColorType = ColorType.Color;
                            fImageSet = true;
                        }
                        else
                        {
                            Trace.WriteLine(sMessagePrefix + "BitmapSavePage returned ColorType.Invalid");
                        }
                    }
                    else
                    {
                        // Other depths are fetched as a Bitmap and assigned to Image, which
                        // deletes any old temp file. Flush(true) then writes the bitmap to a temp
                        // BMP and frees the memory, so success means the page is on disk.
                        Bitmap bmpPage = img.BitmapGetPage(false);
                        if (bmpPage != null)
                        {
                            // DAD-1552 Test for special case
                            m_bJpegCompressedTiff = img.BitmapPageIsJpegCompressedTiff;
                            this.Image = bmpPage;
                            fImageSet = this.Flush(true);
                            if (!fImageSet)
                            {
                                Trace.WriteLine(sMessagePrefix + "Flush returned false");
                            }
                        }
                        else
                        {
                            Trace.WriteLine(sMessagePrefix + "BitmapGetPage returned null");
                        }
                    }
                }
                else
                {
                    // This is an empty page
                    if (!this.PageLoadError)
                    {
                        Trace.WriteLine(sMessagePrefix + "Empty (complexity " + img.BitmapComplexity + ")");
                    }
                    // Empty and failed-load pages only set the flag; fImageSet stays false, so the
                    // method returns false for them.
                    m_bIsEmptyPage = true;
                }
                // The unlock matches the lock taken above, which happens only for a page index of
                // 0 or more.
                if (iPage >= 0)
                {
                    img.BitmapPageUnlock();
                }
            }
            else
            {
                Trace.WriteLine(sMessagePrefix + "Can't lock the image");
            }
            if (fImageSet)
            {
                // The complexity is added to the trace only when an empty-page threshold is
                // configured, i.e. MaxEmptyPageComplexity is above 0.
                sMessagePrefix += "Added (temp file " + Path.GetFileName(m_sTempImageFile) +
                    (img.MaxEmptyPageComplexity > 0 ? ", complexity " + img.BitmapComplexity + ")" : ")");
                Trace.WriteLine(sMessagePrefix);
            }
            return fImageSet;
        }

        /// <summary>
        /// Add an image stored in a temp file
        /// </summary>
        /// <param name="sImageFile">Should always end in '.tif' because the typical source of these is the HP Smart Device Agent</param>
        public bool AddPageImageFile(string sImageFile, int iBitsPerPixel)
        {
            // A missing input file returns false and leaves the page untouched.
            bool fImageSet = false;

            if (File.Exists(sImageFile))
            {
                // The temp name is picked first. For tif, jpg and pdf input the caller's file is
                // moved to this name at the end, so it no longer exists at its original path.
                m_sTempImageFile = NewBitmapFileName;
                switch (Path.GetExtension(sImageFile).ToLower())
                {
                    case ".tif":
                    case ".tiff":
                        // The 8-bit tiff is reopened and resaved uncompressed. Its original is
                        // then deleted and sImageFile is nulled so the move below is skipped. If
                        // BitmapOpen fails, the original is still moved and false is returned.
                        if (iBitsPerPixel == 8)
                        {
                            // DAD-1191: 8-bpp color images get written as-is (no compression) to temp bitmap file
                            Imaging imTempPage = new Imaging();
                            if (imTempPage.BitmapOpen(sImageFile, true, ColorType.Auto))
                            {
                                if (imTempPage.BitmapPageLock(0))
                                {
                                    if (imTempPage.BitmapSavePage(m_sTempImageFile, true) != ColorType.Invalid)
                                    {
                                        ColorType = ColorType.Color;
                                        fImageSet = true;
                                    }
                                }
                                imTempPage.BitmapClose();
                                File.Delete(sImageFile);
                                sImageFile = null;
                            }
                        }
                        else
                        {
                            // 1 bpp maps to Bitone and any other non-8 depth maps to Gray, e.g. 24
                            // bpp gives Gray. The file is moved as-is.
                            m_ctColorType = iBitsPerPixel == 1 ? ColorType.Bitone : ColorType.Gray;
                            fImageSet = true;
                        }
                        break;
                    case ".jpg":
                    case ".jpeg":
                        m_ctColorType = ColorType.Color;
                        fImageSet = true;
                        break;
                    case ".pdf":
                        m_ctColorType = ColorType.Pdf;
                        fImageSet = true;
                        break;
                    // A .dstmp file already uses the temp naming, so it is adopted in place
                    // without a move; a depth of 1 or less leaves the type as Auto. For any
                    // extension not listed, fImageSet stays false but the file is still moved
                    // below.
                    case ".dstmp":
                        m_sTempImageFile = sImageFile;
                        m_ctColorType = (iBitsPerPixel <= 1) ? ColorType.Auto : ColorType.Color;
                        return true;
                }
                if (sImageFile != null)
                {
                    File.Move(sImageFile, m_sTempImageFile);
                }
            }
            return fImageSet;
        }

        public ScanJob ScanJob
        {
            get { return m_sjParent; }
            set
            {
                m_sjParent = value;
            }
        }

        /// <summary>
        /// Every read may load the temp file into memory, and the loaded Bitmap stays there until
        /// Flush or ClearPage releases it.
        /// </summary>
        public Bitmap Image
        {
            get
            {
                RestoreBitmapFromDisk();
                return m_bmpImage;
            }
            set
            {
                // Deleting the temp copy first keeps disk and memory from holding two different
                // versions of the page.
                RemoveBitmapFromDisk();
                m_bmpImage = value;
            }
        }

        /// <summary>
        /// For Pdf pages that are not yet marked empty, a read re-evaluates emptiness. Text means
        /// content. No text and no images means empty. Otherwise the page is empty only if every
        /// tested image is blank.
        /// </summary>
        public bool IsEmptyPage
        {
            get
            {
                // Without a parent job, or for non-Pdf pages, the stored flag is returned
                // unchanged.
                if (!m_bIsEmptyPage && ColorType == ColorType.Pdf && m_sjParent != null)
                {
                    // The following code is executed at EmptyPageIdentification time (BackgroundService)
                    // Return information about the page that has already been written as a temporary pdf file (m_sTempImageFile)
                    m_aPdfImages = null;
                    try
                    {
                        // Content is fetched only while m_sbPdfText is still null. Once it has
                        // been loaded, later reads get false here and keep the earlier result.
                        if (GetPdfPageContent())
                        {
                            // Any extracted text, even a single character, makes the page
                            // non-empty without testing its images.
                            if (m_sbPdfText != null && m_sbPdfText.Length > 0)
                            {
                                m_bIsEmptyPage = false;
                            }
                            else if (m_aPdfImages == null || m_aPdfImages.Length == 0)
                            {
                                m_bIsEmptyPage = true;
                            }
                            else 
                            {
                                // Starts as empty and lets the first non-blank image clear the
                                // flag. The blank test uses the monitor's imaging settings when a
                                // monitor exists.
                                m_bIsEmptyPage = true;
                                Imaging img = new Imaging();
                                if (ScanJob.ScanJobMonitor != null)
                                {
                                    ScanJob.ScanJobMonitor.SetImagingConfiguration(ref img);
                                }
                                // A null first entry means the image could not be loaded. The page
                                // is then converted through ConvertUnsupportedPageImage and
                                // tested. A failed conversion (null stream) keeps the page as
                                // non-empty.
                                if (m_aPdfImages[0] == null) // DAD-1399: image format encountered not supported by .net (Indexed TIFF CCITT4)
                                {
                                    // This code only used for PDF source files to generate output pages.
                                    // PDF output files will generally have the page stored as-is in the output file.
                                    MemoryStream msImage = DornenoPDFFile.ConvertUnsupportedPageImage(m_sTempImageFile, m_bPdfColorImage);
                                    if(msImage != null)
                                    {
                                        using (Bitmap page = new Bitmap(msImage))
                                        {
                                            if (img.BitmapOpen(page))
                                            {
                                                if (!img.BitmapIsEmptyPage)
                                                {
                                                    m_bIsEmptyPage = false;
                                                }
                                                img.BitmapClose();
                                            }
                                        }
                                        
                                        if (m_bIsEmptyPage)
                                        {
                                            Trace.WriteLine(String.Format("PDF source page number {0} is empty (converted unsupported image format).", m_iSourcePageNumber));
                                        }
                                    }
                                    else
                                    {
                                        m_bIsEmptyPage = false;
                                    }
                                }
                                else
                                {
                                    // Stops at the first non-blank image. An exception on any one
                                    // image also counts as content, so the page is kept.
                                    foreach (Image pImage in m_aPdfImages)
                                    {
                                        // DAD-1399: need to consider image type unsupported by .net BitmapToWIC conversion WIC_E_UNSUPPORTEDPIXELFORMAT
                                        try 
                                        {
                                            bool pImageCreated = false;
                                            Bitmap pBitmap = null;
                                            if (pImage is Bitmap)
                                            {
                                                pBitmap = (Bitmap)pImage;
                                            }
                                            else 
                                            {
                                                pImageCreated = true;
                                                // Images that are not Bitmaps are copied into a new
                                                // Bitmap, which is disposed right after the test.
                                                // Real Bitmaps are used directly and released in the
                                                // loop after the try.
                                                pBitmap = new Bitmap(pImage);
                                            }
                                            if (img.BitmapOpen(pBitmap))
                                            {
                                                if (!img.BitmapIsEmptyPage)
                                                {
                                                    m_bIsEmptyPage = false;
                                                }
                                                // The complexity trace is written only when the
                                                // source page number is known (above 0).
                                                if (m_iSourcePageNumber > 0)
                                                {
                                                    Trace.WriteLine(String.Format("PDF source page number {0} complexity {1}{2}.", m_iSourcePageNumber, img.BitmapComplexity, m_bIsEmptyPage ? ": empty" : String.Empty));
                                                }
                                                img.BitmapClose();
                                            }
                                            if (pImageCreated)
                                            {
                                                pBitmap.Dispose();
                                            }
                                        }
                                        catch (Exception ex)
                                        {
                                            Trace.Write(ex);
                                            m_bIsEmptyPage = false;
                                        }
                                        if (!m_bIsEmptyPage)
                                        {
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any failure while reading the pdf counts as content, so the page is not
                        // dropped as empty.
                        Trace.Write(ex);
                        m_bIsEmptyPage = false;
                    }
                    // The extracted images are released after each evaluation, whatever the result
                    // was.
                    if (m_aPdfImages != null)
                    {
                        foreach (Image pImage in m_aPdfImages)
                        {
                            if (pImage != null)
                            {
                                pImage.Dispose();
                            }
                        }
                    }
                }
                return m_bIsEmptyPage;
            }

            // Setting true also stops later reads from re-evaluating a Pdf page, because the
            // getter only evaluates pages still marked non-empty.
            set
            {
                m_bIsEmptyPage = value;
            }
        }

        internal bool PageLoadError { get { return m_bPageLoadError; } }

        /// <summary>
        /// Reads page 1 of the temp pdf into the image array, text buffer and color flag. Returns
        /// false for non-Pdf pages, when content was already loaded, or on any exception.
        /// </summary>
        private bool GetPdfPageContent()
        {
            try
            {
                if (ColorType == ColorType.Pdf && m_sbPdfText == null)
                {
                    return DornenoPDFGetContent.GetPdfPageContent(m_sTempImageFile, 1, PdfContentType.Complete, 
                        out m_aPdfImages, out m_sbPdfText, out m_bPdfColorImage);
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        public bool IsSplitterBarcode
        {
            get { return m_bIsSplitterPage; }
            set { m_bIsSplitterPage = value; }
        }

        public bool IsSubSplitterBarcode
        {
            get { return m_bIsSubSplitterPage; }
            set { m_bIsSubSplitterPage = value; }
        }

        public string QRCodeKey
        {
            get { return m_sQRCodeKey; }
            set { m_sQRCodeKey = value; }
        }

        public ColorType ColorType
        {
            get { return m_ctColorType; }
            set { m_ctColorType = value; }
        }

        /// <summary>
        /// Checks only that a path is recorded, not that the file still exists; BitmapExistsOnDisk
        /// does that check.
        /// </summary>
        public bool HasImage
        {
            get { return m_bmpImage != null || m_sTempImageFile != null; }
        }

        public int SourcePageNumber
        {
            get { return m_iSourcePageNumber; }
            set { m_iSourcePageNumber = value; }
        }

        public string[] Barcodes
        {
            get { return m_asBarcodes; }
        }

        /// <summary>
        /// Copies the parent's config on first access and caches it. IsValidBarcode reads the field
        /// directly, so it depends on DetectBarcodes having read this property first.
        /// </summary>
        private BarcodeConfig BarcodeWatcherConfig
        {
            get
            {
                if (m_oBarcodeWatcherConfig == null && m_sjParent != null)
                {
                    m_oBarcodeWatcherConfig = m_sjParent.BarcodeWatcherConfig;
                }
                return m_oBarcodeWatcherConfig;
            }
        }

        ///<summary>
        ///Pre processes the page (find Barcodes, determine image type).
        ///</summary>
        public bool ProcessPage(int iPage)
        {
            try
            {
                // A page with an image always returns true, whether or not barcode detection ran.
                if (HasImage)
                {
                    SetColorType();
                    // Dereferences the parent job, so ScanJob must be set first; otherwise the
                    // exception is caught and false is returned.
                    if (!m_sjParent.SuppressProcessing)
                    {
                        DetectBarcodes();
                    }
                    return true;
                }
                // No image is expected on a page that was already written or that is a splitter or
                // QR page, so the warning is traced only for other pages.
                if (!this.PageIsWritten && !this.IsSplitterBarcode && 
                    !this.IsSubSplitterBarcode && this.QRCodeKey.Length == 0)
                {
                    Trace.WriteLine("Cannot process page, no Image present");
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        /// <summary>
        /// Pdf pages keep their type. Other pages are typed from the current bitmap, which
        /// overrides any type set while adding the image; the JPEG setting decides between Color
        /// and Gray.
        /// </summary>
        private bool SetColorType()
        {
            if (ColorType != ColorType.Pdf)
            {
                // Reading Image here reloads a flushed page from its temp file.
                if (Image == null)
                {
                    return false;
                }
                // Only 1-bpp indexed bitmaps count as Bitone; every other pixel format falls to
                // the JPEG-based choice.
                if (Image.PixelFormat == PixelFormat.Format1bppIndexed)
                {
                    ColorType = ColorType.Bitone;
                }
                else
                {
                    if (JPEGSettings.GetSettings().UseJPEGCompression)
                        ColorType = ColorType.Color;
                    else
                        ColorType = ColorType.Gray;
                }
            }
            return true;
        }

        private bool DetectBarcodes()
        {
            try
            {
                // Resets the flags first so a repeated run does not keep results from an earlier
                // one; the empty flag is set through the property setter.
                this.IsSplitterBarcode = false;
                this.IsSubSplitterBarcode = false;
                this.IsEmptyPage = false;
                if (HasImage)
                {
                    System.Collections.ArrayList alBarcodes = new System.Collections.ArrayList();
                    // With detection disabled the list stays empty, so the page goes straight to
                    // the blank-page check below.
                    if (!m_sjParent.DisableBarcodeDetection)
                    {
                        // Start StopWatch
                        Stopwatch swBarcode = new Stopwatch();
                        swBarcode.Start();

                        // Without a barcode config, detection is a quick scan for Code128, plus
                        // DataMatrix when the job detects QR splitter pages. With a config it is a
                        // full scan for Code128 and Code39, DataMatrix when QR scanning is on, and
                        // despeckle from the config. These settings are static on BarcodeImaging,
                        // so each page sets them again before scanning.
                        if (BarcodeWatcherConfig == null)
                        {
                            BarcodeImaging.FullScanBarcodeTypes = BarcodeImaging.BarcodeType.Code128;
                            if (m_sjParent != null && m_sjParent.DetectQRSplitterPages)
                            {
                                BarcodeImaging.FullScanBarcodeTypes |= BarcodeImaging.BarcodeType.DataMatrix;
                            }
                            BarcodeImaging.QuickScan = true;
                        }
                        else
                        {
                            BarcodeImaging.FullScanBarcodeTypes =
                                BarcodeImaging.BarcodeType.Code128 |
                                BarcodeImaging.BarcodeType.Code39;
                            if (BarcodeWatcherConfig.ScanForQrCodes)
                            {
                                BarcodeImaging.FullScanBarcodeTypes |= BarcodeImaging.BarcodeType.DataMatrix;
                            }
                            BarcodeImaging.QuickScan = false;
                            BarcodeImaging.ImageDespeckle =
                                BarcodeWatcherConfig.ImageDespeckle;
                        }

                        BarcodeImaging.UseBarcodeZones = false;

                        // A page with a temp file is scanned from the file's first page, which
                        // also covers temp pdfs. Otherwise the in-memory image is scanned.
                        if (m_sTempImageFile != null)
                        {
                            if (this.BarcodeWatcherConfig != null && this.BarcodeWatcherConfig.PdfRenderType != null)
                            {
                                BarcodeImaging.PDFReadingType = this.BarcodeWatcherConfig.PdfRenderType;
                            }
                            BarcodeImaging.ScanFirstPage(ref alBarcodes, m_sTempImageFile);
                        }
                        else
                        {
                            BarcodeImaging.FullScanPage(ref alBarcodes, Image, 20);
                        }
                        // Walks the list backwards so RemoveAt does not shift entries that have
                        // not been visited yet.
                        for (int i = alBarcodes.Count - 1; i >= 0; i--)
                        {
                            string sBarcode = (string)alBarcodes[i];
                            // Splitter and sub-splitter barcodes only set their flags and stay in
                            // the list; they skip validation.
                            if (sBarcode == "DORNENO")
                            {
                                IsSplitterBarcode = true;
                            }
                            else if (sBarcode == "DDIS2")
                            {
                                IsSubSplitterBarcode = true;
                            }
                            else
                            {
                                // For "ABC|QR", QRCodeKey keeps "ABC|QR" and "ABC" is validated.
                                // The list entry itself keeps the suffix.
                                bool isQrCode = sBarcode.EndsWith("|QR") || sBarcode.EndsWith("|QRS");
                                if (isQrCode)
                                {
                                    QRCodeKey = sBarcode; // We have a QR-code (scan profile) key
                                    sBarcode = sBarcode.Split(new char[] { '|' })[0]; // Remove |QR(S) from key
                                }
                                // A QR key set here, or by an entry later in the list, sends this
                                // and every earlier entry through the scan-profile check in
                                // IsValidBarcode.
                                if (!IsValidBarcode(sBarcode))
                                {
                                    Trace.WriteLine(sBarcode + " found, but is not valid");
                                    alBarcodes.RemoveAt(i);
                                }
                                else if (!isQrCode && BarcodeWatcherConfig == null)
                                {
                                    // DAD-1435: test here for classification barcodes (superfluous at this point unless a scanprofile is specified)
                                    alBarcodes.RemoveAt(i);
                                }
                            }
                        }
                        swBarcode.Stop();

                        // Adds this page's detection time to the job's running barcode time.
                        m_sjParent.PerfStats.BarcodeTimeMs += Convert.ToInt32(swBarcode.ElapsedMilliseconds);
                    }

                    if (alBarcodes.Count > 0)
                    {
                        m_asBarcodes = (string[])alBarcodes.ToArray(typeof(string));
                    }
                    else
                    {
                        m_asBarcodes = null;
                        // The blank-page test runs only when no barcode was kept, the page is not
                        // Pdf, its source page number is known, and the monitor has a blank-page
                        // complexity threshold above 0.
                        if (m_iSourcePageNumber > 0 && m_ctColorType != ColorType.Pdf && m_sjParent != null && m_sjParent.ScanJobMonitor != null)
                        {
                            if (m_sjParent.ScanJobMonitor.ScanBlankPageComplexity > 0 || m_sjParent.ScanJobMonitor.ScanBlankPageComplexityColor > 0)
                            {
                                Imaging img = new Imaging();
                                m_sjParent.ScanJobMonitor.SetImagingConfiguration(ref img);
                                try
                                {
                                    // Any error in the blank test is ignored, and the page stays
                                    // non-empty from the reset above.
                                    if (img.BitmapOpen(this.Image))
                                    {
                                        this.IsEmptyPage = img.BitmapIsEmptyPage;
                                        img.BitmapClose();
                                    }
                                }
                                catch {}
                            }
                        }
                    }
                    return true;
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        private bool IsValidBarcode(string sBarcode)
        {
            // Once a QR key exists, validity depends only on the monitor's registered scan
            // profiles, and the barcode config is ignored.
            if (QRCodeKey.Length > 0 && m_sjParent != null && m_sjParent.ScanJobMonitor != null)
            {
                // Quick check for barcode format valid for registered scanprofiles
                return m_sjParent.ScanJobMonitor.IsValidBarcode(sBarcode, null);
            }
            // Uses the cached field instead of the property, so a config that was never loaded
            // makes every non-QR barcode invalid.
            if (m_oBarcodeWatcherConfig == null)
            {
                // We only know about splitter(/subsplitter) or QR Codes (index values) barcodes
                return false;
            }
            if(m_oBarcodeWatcherConfig.IsValidBarcode(sBarcode))
            {
                // A barcode the config accepts is kept unless IgnoreNonItemBarcodes is set. In
                // that case the monitor must also accept it, unless the parent job or monitor is
                // missing.
                return m_oBarcodeWatcherConfig.IgnoreNonItemBarcodes == false || 
                    m_sjParent == null || m_sjParent.ScanJobMonitor == null ||
                    m_sjParent.ScanJobMonitor.IsValidBarcode(sBarcode, m_oBarcodeWatcherConfig);
            }
            return false;
        }

        /// <summary>
        /// Writes Page to the provided filename
        /// </summary>
        public bool WritePage(string sFileName)
        {
            try
            {
                // Empty pages are not written but are still cleared below, and the method then
                // returns false unless PageIsWritten was already true.
                if (false == IsEmptyPage)
                {
                    // A page from a source pdf, with page number 1 or more, is taken from the
                    // job's pdf instead of being re-encoded.
                    if(this.ScanJob.PdfFile != null && this.SourcePageNumber >= 1)
                    {
                        if (this.ColorType == ColorType.Pdf && BitmapExistsOnDisk)
                        {
                            // The page is already available as a temporary pdf file: move it to the output location
                            if (String.Compare(m_sTempImageFile, sFileName, true) != 0)
                            {
                                // An existing target is deleted first because File.Move does not
                                // overwrite.
                                if (File.Exists(sFileName))
                                {
                                    File.Delete(sFileName);
                                }
                                File.Move(m_sTempImageFile, sFileName);
                            }
                            this.PageIsWritten = true;
                            // Nulling the path keeps ClearPage below from deleting the file that
                            // has just become the output.
                            m_sTempImageFile = null;
                        }
                        else
                        {
                            // If a page is requested from an existing pdf document one can save time by avoiding repeated temp file writes
                            this.PageIsWritten = this.ScanJob.PdfFile.ExtractAndSavePdfPage(this.SourcePageNumber, sFileName);
                        }
                    }
                    else
                    {
                        // Must write the page to disk because is was modified (DAD-914, DAD-1033, DAD-1046)
                        Imaging im = new Imaging();
                        // The monitor's imaging configuration, when present, shapes how the bitmap
                        // is encoded.
                        if (this.ScanJob.ScanJobMonitor != null)
                        {
                            this.ScanJob.ScanJobMonitor.SetImagingConfiguration(ref im);
                        }
                        // The Image getter reloads a flushed page here, and the color type set by
                        // SetColorType picks the output encoding.
                        this.PageIsWritten = im.SaveWindowsBitmap(this.Image, sFileName, this.ColorType, this.m_bJpegCompressedTiff);
                    }
                }
                // The page is cleared whatever the outcome, deleting the bitmap and temp file, so
                // a page can be written only once.
                bool clearPageSucceeded = this.ClearPage();

                if (this.PageIsWritten)
                {
                    // DAD-1046
                    m_sOutputFile = sFileName;
                }
                // Reports success only if the page was written and its memory and temp file were
                // released.
                return this.PageIsWritten && clearPageSucceeded;
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        public bool ClearPage()
        {
            return DisposeImage(true);
        }

        /// <summary>
        /// Flush passes false so the temp file survives as the page's only copy. ClearPage passes
        /// true to drop both.
        /// </summary>
        private bool DisposeImage(bool bRemoveFromDisk)
        {
            try
            {
                if (m_bmpImage != null)
                {
                    m_bmpImage.Dispose();
                    m_bmpImage = null;
                }
                if (bRemoveFromDisk)
                {
                    this.RemoveBitmapFromDisk();
                }
                return true;
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        #region "Flushing"
        /// <summary>
        /// Reduces the number of open bitmaps to preserve memory
        /// </summary>
        public bool Flush(bool bCommitChanges)
        {
            bool bSuccess = false;
            try
            {
                // Reads as (HasImage && (commit || no disk copy)) ? save : true. A page without an
                // image, or an uncommitted page already on disk, counts as success without saving.
                // A commit with only a temp file and no bitmap fails, because SaveBitmapToDisk
                // needs the bitmap.
                if (HasImage && (bCommitChanges || !BitmapExistsOnDisk) ? SaveBitmapToDisk() : true)
                {
                    // The bitmap is disposed only after the save succeeded, so the pixels are
                    // never lost.
                    DisposeImage(false);
                    bSuccess = true;
                    Imaging.GCCollect(0, true, false, false);
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return bSuccess;
        }
        #endregion

        public bool PageIsWritten
        {
            get { return m_bPageIsWrittenToOutput; }
            set { m_bPageIsWrittenToOutput = value; }
        }

        // DAD-1046
        public string OutputFile
        {
            get { return m_sOutputFile; }
        }

        /// <summary>
        /// Unlike HasImage, checks that the recorded temp file still exists.
        /// </summary>
        private bool BitmapExistsOnDisk
        {
            get { return m_sTempImageFile != null && m_sTempImageFile.Length > 0 && File.Exists(m_sTempImageFile); }
        }

        /// <summary>
        /// Each read creates a new name, using the job's temp naming when a parent exists and
        /// otherwise a .dstmp file in the system temp folder.
        /// </summary>
        private string NewBitmapFileName
        {
            get
            {
                if (m_sjParent != null)
                {
                    return m_sjParent.GetTempFileName();
                }
                return DornenoTempFile.GetTempFileName(Path.GetTempPath(), ".dstmp");
            }
        }

        /// <summary>
        /// Returns false when no bitmap is in memory. The old temp file is deleted before the new
        /// one is written.
        /// </summary>
        private bool SaveBitmapToDisk()
        {
            try
            {
                if (m_bmpImage != null)
                {
                    RemoveBitmapFromDisk();
                    m_sTempImageFile = NewBitmapFileName;
                    m_bmpImage.Save(m_sTempImageFile, BmpGetCodec(), null);
                    return true;
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
                // If the save failed before the file was created, the path is cleared so HasImage
                // does not report a missing copy.
                if (!File.Exists(m_sTempImageFile))
                {
                    m_sTempImageFile = null;
                }
            }
            return false;
        }

        /// <summary>
        /// Cached lazily in the static field; the first call performs the lookup.
        /// </summary>
        private static ImageCodecInfo BmpGetCodec()
        {
            if (m_iciBmpCodec == null)
            {
                m_iciBmpCodec = Imaging.GetEncoderInfo("image/bmp");
            }
            return m_iciBmpCodec;
        }

        private bool RestoreBitmapFromDisk()
        {
            try
            {
                if (m_bmpImage == null && BitmapExistsOnDisk)
                {
                    // Pdf pages report success without loading, so Image stays null for them.
                    if(m_ctColorType != ColorType.Pdf)
                    {
                        // A Bitmap built from a path keeps that file open until it is disposed,
                        // which is why DisposeImage disposes the bitmap before deleting the temp
                        // file.
                        m_bmpImage = new Bitmap(m_sTempImageFile);
                    }
                    return true;
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        /// <summary>
        /// Returns false in every case, and callers ignore the result. A failed delete is traced
        /// and the path is kept.
        /// </summary>
        private bool RemoveBitmapFromDisk()
        {
            try
            {
                if (BitmapExistsOnDisk)
                {
                    File.Delete(m_sTempImageFile);
                    m_sTempImageFile = null;
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        /// <summary>
        /// Deletes the temp file, releases the bitmap and disposes any extracted pdf images,
        /// tracing instead of throwing on errors.
        /// </summary>
        public void Dispose()
        {
            try
            {
                RemoveBitmapFromDisk();
                this.ClearPage();
                // DAD-650
                // DAD-1399
                if (m_aPdfImages != null)
                {
                    foreach (Image imPage in m_aPdfImages)
                    {
                        if (imPage != null)
                        {
                            imPage.Dispose();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
        }

        /// <summary>
        /// Runs the same cleanup, so temp files are also removed when the page is finalized without
        /// an explicit Dispose.
        /// </summary>
        ~ScanPage()
        {
            Dispose();
        }
    }
}
