using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using iTextSharp.text.pdf;

namespace Dorneno.Scanning
{
    public enum PdfContentType
    {
        Complete
    }

    /// <summary>
    /// Reads what a PDF page holds: the strings it shows and its images.
    /// </summary>
    public static class DornenoPDFGetContent
    {
        /// <summary>
        /// An image that .NET can't read (other than JPEG or 8-bit/1-bit gray or RGB) comes back as
        /// null. bColorImage tells whether an image of the page is RGB.
        /// </summary>
        public static bool GetPdfPageContent(string sPdfFile, int iPage, PdfContentType ctType,
            out System.Drawing.Image[] aImages, out StringBuilder sbText, out bool bColorImage)
        {
            aImages = null;
            sbText = new StringBuilder();
            bColorImage = false;
            try
            {
                using (PdfReader reader = new PdfReader(sPdfFile))
                {
                    PdfContentParser parser = new PdfContentParser(new PrTokeniser(reader.GetPageContent(iPage)));
                    List<PdfObject> lOperands = new List<PdfObject>();
                    while (parser.Parse(lOperands).Count > 0)
                    {
                        string sOperator = lOperands[lOperands.Count - 1].ToString();
                        if (sOperator == "Tj" || sOperator == "TJ" || sOperator == "'" || sOperator == "\"")
                        {
                            AddStrings(lOperands[lOperands.Count - 2], sbText);
                        }
                    }
                    List<System.Drawing.Image> lImages = new List<System.Drawing.Image>();
                    PdfDictionary dictXObjects = reader.GetPageN(iPage).GetAsDict(PdfName.Resources)?.GetAsDict(PdfName.Xobject);
                    if (dictXObjects != null)
                    {
                        foreach (PdfName name in dictXObjects.Keys)
                        {
                            PrStream stream = PdfReader.GetPdfObject(dictXObjects.Get(name)) as PrStream;
                            if (stream != null && PdfName.Image.Equals(stream.Get(PdfName.Subtype)))
                            {
                                bool bRgb = PdfName.Devicergb.Equals(stream.Get(PdfName.Colorspace));
                                bColorImage |= bRgb;
                                lImages.Add(ReadImage(stream, bRgb));
                            }
                        }
                    }
                    aImages = lImages.ToArray();
                }
                return true;
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return false;
        }

        private static void AddStrings(PdfObject obj, StringBuilder sbText)
        {
            if (obj is PdfString)
            {
                sbText.Append(((PdfString)obj).ToUnicodeString());
            }
            else if (obj is PdfArray)
            {
                foreach (PdfObject item in ((PdfArray)obj).ArrayList)
                {
                    AddStrings(item, sbText);
                }
            }
        }

        private static System.Drawing.Image ReadImage(PrStream stream, bool bRgb)
        {
            try
            {
                PdfObject filter = stream.Get(PdfName.Filter);
                if (filter != null && filter.ToString().Contains("DCTDecode"))
                {
                    return new Bitmap(new MemoryStream(PdfReader.GetStreamBytesRaw(stream)));
                }
                int iWidth = stream.GetAsNumber(PdfName.Width).IntValue;
                int iHeight = stream.GetAsNumber(PdfName.Height).IntValue;
                int iBits = stream.GetAsNumber(PdfName.Bitspercomponent).IntValue;
                bool bGray = PdfName.Devicegray.Equals(stream.Get(PdfName.Colorspace));
                if (!(bRgb || bGray) || (iBits != 8 && !(iBits == 1 && bGray)))
                {
                    return null;
                }
                byte[] abData = PdfReader.GetStreamBytes(stream);
                int iSamples = bRgb ? 3 : 1;
                int iRowBytes = (iWidth * iSamples * iBits + 7) / 8;
                Bitmap bmp = new Bitmap(iWidth, iHeight, PixelFormat.Format24bppRgb);
                BitmapData bd = bmp.LockBits(new Rectangle(0, 0, iWidth, iHeight), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
                byte[] abRow = new byte[bd.Stride];
                for (int y = 0; y < iHeight; y++)
                {
                    for (int x = 0; x < iWidth; x++)
                    {
                        int o = y * iRowBytes;
                        byte r, g, b;
                        if (iBits == 1)
                        {
                            r = g = b = (byte)(((abData[o + x / 8] >> (7 - x % 8)) & 1) != 0 ? 255 : 0);
                        }
                        else if (bRgb)
                        {
                            r = abData[o + x * 3]; g = abData[o + x * 3 + 1]; b = abData[o + x * 3 + 2];
                        }
                        else
                        {
                            r = g = b = abData[o + x];
                        }
                        abRow[x * 3] = b; abRow[x * 3 + 1] = g; abRow[x * 3 + 2] = r;
                    }
                    Marshal.Copy(abRow, 0, bd.Scan0 + y * bd.Stride, abRow.Length);
                }
                bmp.UnlockBits(bd);
                return bmp;
            }
            catch (Exception ex)
            {
                Trace.Write(ex);
            }
            return null;
        }
    }
}
