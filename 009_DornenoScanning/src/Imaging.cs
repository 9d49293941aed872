using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime;
using System.Runtime.InteropServices;

namespace Dorneno.Scanning
{
    /// <summary>
    /// Opens an image file (a TIFF may hold several pages) or a bitmap, gives its pages and tells
    /// blank pages by their complexity: the dark pixels per 100,000 pixels of the page.
    /// </summary>
    public class Imaging
    {
        private Bitmap m_bmpSource;
        private bool m_bOwnsSource;
        private bool m_bPageLocked;
        private int m_iComplexity = -1;
        private bool m_bColorPage;

        /// <summary>
        /// A bitonal or gray page up to this complexity is empty; 0 switches the test off.
        /// </summary>
        public int MaxEmptyPageComplexity { get; set; }

        /// <summary>
        /// The same for a colour page.
        /// </summary>
        public int MaxEmptyPageComplexityColor { get; set; }

        public int PageCount
        {
            get
            {
                try
                {
                    return m_bmpSource == null ? 0 : m_bmpSource.GetFrameCount(FrameDimension.Page);
                }
                catch
                {
                    return 1;
                }
            }
        }

        /// <summary>
        /// The file stays open until BitmapClose. The page is read as it is stored, whatever the
        /// colour type asked for.
        /// </summary>
        public bool BitmapOpen(string sFile, bool bReadOnly, ColorType ctWanted)
        {
            BitmapClose();
            try
            {
                m_bmpSource = new Bitmap(sFile);
                m_bOwnsSource = true;
                return true;
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        /// <summary>
        /// The bitmap itself becomes the current page; it stays the caller's.
        /// </summary>
        public bool BitmapOpen(Bitmap bmp)
        {
            BitmapClose();
            if (bmp == null)
            {
                return false;
            }
            m_bmpSource = bmp;
            m_bPageLocked = true;
            return true;
        }

        public void BitmapClose()
        {
            if (m_bOwnsSource && m_bmpSource != null)
            {
                m_bmpSource.Dispose();
            }
            m_bmpSource = null;
            m_bOwnsSource = false;
            m_bPageLocked = false;
            m_iComplexity = -1;
        }

        /// <summary>
        /// Makes the zero-based page the current one.
        /// </summary>
        public bool BitmapPageLock(int iPage)
        {
            if (m_bmpSource == null || iPage < 0 || iPage >= PageCount)
            {
                return false;
            }
            if (PageCount > 1)
            {
                m_bmpSource.SelectActiveFrame(FrameDimension.Page, iPage);
            }
            m_bPageLocked = true;
            m_iComplexity = -1;
            return true;
        }

        /// <summary>
        /// The complexity of the page stays readable until another page is locked.
        /// </summary>
        public void BitmapPageUnlock()
        {
            m_bPageLocked = false;
        }

        public int BitmapPageGetBPP()
        {
            return m_bPageLocked ? System.Drawing.Image.GetPixelFormatSize(m_bmpSource.PixelFormat) : 0;
        }

        public int BitmapComplexity
        {
            get
            {
                if (m_iComplexity < 0 && m_bPageLocked)
                {
                    MeasurePage();
                }
                return m_iComplexity < 0 ? 0 : m_iComplexity;
            }
        }

        public bool BitmapIsEmptyPage
        {
            get
            {
                int iComplexity = BitmapComplexity;
                int iMax = m_bColorPage ? MaxEmptyPageComplexityColor : MaxEmptyPageComplexity;
                return m_bPageLocked && iMax > 0 && iComplexity <= iMax;
            }
        }

        public bool BitmapPageIsJpegCompressedTiff
        {
            get
            {
                try
                {
                    // TIFF tag 259 (Compression), value 7 is JPEG
                    PropertyItem pi = m_bmpSource.GetPropertyItem(259);
                    return pi != null && BitConverter.ToUInt16(pi.Value, 0) == 7;
                }
                catch
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// A copy of the current page that the caller owns.
        /// </summary>
        public Bitmap BitmapGetPage(bool bKeepFormat)
        {
            if (!m_bPageLocked)
            {
                return null;
            }
            return m_bmpSource.Clone(new Rectangle(0, 0, m_bmpSource.Width, m_bmpSource.Height), m_bmpSource.PixelFormat);
        }

        /// <summary>
        /// Writes the current page as an uncompressed bitmap file.
        /// </summary>
        public ColorType BitmapSavePage(string sFile, bool bUncompressed)
        {
            try
            {
                if (m_bPageLocked)
                {
                    if (m_iComplexity < 0)
                    {
                        MeasurePage();
                    }
                    m_bmpSource.Save(sFile, ImageFormat.Bmp);
                    if (m_bmpSource.PixelFormat == PixelFormat.Format1bppIndexed)
                    {
                        return ColorType.Bitone;
                    }
                    return m_bColorPage ? ColorType.Color : ColorType.Gray;
                }
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return ColorType.Invalid;
        }

        /// <summary>
        /// Writes a page to a TIFF (or a JPEG, by extension): CCITT4 for bitonal pages, JPEG
        /// compression where the source was a JPEG compressed TIFF, LZW otherwise.
        /// </summary>
        public bool SaveWindowsBitmap(Bitmap bmp, string sFile, ColorType ctColorType, bool bJpegCompressedTiff)
        {
            string sExtension = System.IO.Path.GetExtension(sFile).ToLower();
            if (sExtension == ".jpg" || sExtension == ".jpeg")
            {
                bmp.Save(sFile, ImageFormat.Jpeg);
                return true;
            }
            EncoderValue evCompression = ctColorType == ColorType.Bitone ? EncoderValue.CompressionCCITT4 :
                (bJpegCompressedTiff ? EncoderValue.CompressionNone : EncoderValue.CompressionLZW);
            try
            {
                using (EncoderParameters ep = new EncoderParameters(1))
                {
                    ep.Param[0] = new EncoderParameter(Encoder.Compression, (long)evCompression);
                    bmp.Save(sFile, GetEncoderInfo("image/tiff"), ep);
                }
            }
            catch (Exception ex)
            {
                // Not every GDI+ takes each compression: write the page as it is.
                Trace.Write(ex);
                bmp.Save(sFile, ImageFormat.Tiff);
            }
            return true;
        }

        public static void GCCollect(int iGeneration, bool bForced, bool bWaitForFinalizers, bool bCompactLargeObjectHeap)
        {
            if (bCompactLargeObjectHeap)
            {
                GCSettings.LargeObjectHeapCompactionMode = GCLargeObjectHeapCompactionMode.CompactOnce;
            }
            GC.Collect(iGeneration, bForced ? GCCollectionMode.Forced : GCCollectionMode.Optimized);
            if (bWaitForFinalizers)
            {
                GC.WaitForPendingFinalizers();
            }
        }

        public static ImageCodecInfo GetEncoderInfo(string sMimeType)
        {
            foreach (ImageCodecInfo ici in ImageCodecInfo.GetImageEncoders())
            {
                if (ici.MimeType == sMimeType)
                {
                    return ici;
                }
            }
            return null;
        }

        /// <summary>
        /// Counts the dark pixels (luminance below half) and notes whether the page has colour.
        /// </summary>
        private void MeasurePage()
        {
            int iWidth = m_bmpSource.Width, iHeight = m_bmpSource.Height;
            BitmapData bd = m_bmpSource.LockBits(new Rectangle(0, 0, iWidth, iHeight), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
            try
            {
                byte[] abRow = new byte[iWidth * 4];
                long lDark = 0;
                bool bColor = false;
                for (int y = 0; y < iHeight; y++)
                {
                    Marshal.Copy(bd.Scan0 + y * bd.Stride, abRow, 0, abRow.Length);
                    for (int x = 0; x < abRow.Length; x += 4)
                    {
                        int b = abRow[x], g = abRow[x + 1], r = abRow[x + 2];
                        if (r * 299 + g * 587 + b * 114 < 128000)
                        {
                            lDark++;
                        }
                        if (!bColor && (Math.Abs(r - g) > 32 || Math.Abs(g - b) > 32))
                        {
                            bColor = true;
                        }
                    }
                }
                m_iComplexity = (int)(lDark * 100000 / Math.Max(1L, (long)iWidth * iHeight));
                m_bColorPage = bColor;
            }
            finally
            {
                m_bmpSource.UnlockBits(bd);
            }
        }
    }
}
