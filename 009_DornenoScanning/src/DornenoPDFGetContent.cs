/*
 * Extracts the text and images of one page of a PDF with iTextSharp. GetPdfPageContent tokenises
 * the page's content stream and hands the string operand of each text-showing operator to
 * AddStrings. It then walks the page's image XObjects through ReadImage, which asks Components for
 * the colour space and rebuilds the samples as a 24-bit bitmap. Each bitmap's Tag holds whether
 * its colour space is RGB, and the caller's colour flag is the OR of those tags. Failures are
 * traced: an exception while reading the page gives false, and an image that can't be read gives a
 * null entry.
 */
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
        /// An image that .NET can't read (other than JPEG, or 8-bit gray, RGB or indexed, or 1-bit
        /// gray) comes back as null. bColorImage tells whether an image of the page is RGB.
        /// </summary>
        public static bool GetPdfPageContent(string sPdfFile, int iPage, PdfContentType ctType,
            out System.Drawing.Image[] aImages, out StringBuilder sbText, out bool bColorImage)
        {
            // The outputs are set first so they hold defined values when an exception returns
            // false; aImages stays null in that case.
            aImages = null;
            sbText = new StringBuilder();
            bColorImage = false;
            try
            {
                // iPage counts from 1, as pages do in iTextSharp.
                using (PdfReader reader = new PdfReader(sPdfFile))
                {
                    PdfContentParser parser = new PdfContentParser(new PrTokeniser(reader.GetPageContent(iPage)));
                    List<PdfObject> lOperands = new List<PdfObject>();
                    // Parse fills the list with one operation's operands followed by its operator,
                    // and returns it empty at the end of the stream.
                    while (parser.Parse(lOperands).Count > 0)
                    {
                        string sOperator = lOperands[lOperands.Count - 1].ToString();
                        // For each of these operators the string, or for TJ the array of strings
                        // and spacing numbers, is the operand just before the operator. This also
                        // holds for ", whose two spacing numbers come first.
                        if (sOperator == "Tj" || sOperator == "TJ" || sOperator == "'" || sOperator == "\"")
                        {
                            AddStrings(lOperands[lOperands.Count - 2], sbText);
                        }
                    }
                    List<System.Drawing.Image> lImages = new List<System.Drawing.Image>();
                    // Only the XObjects listed directly in the page's resources are looked at; a
                    // missing resource or XObject dictionary leaves the image list empty.
                    PdfDictionary dictXObjects = reader.GetPageN(iPage).GetAsDict(PdfName.Resources)?.GetAsDict(PdfName.Xobject);
                    if (dictXObjects != null)
                    {
                        foreach (PdfName name in dictXObjects.Keys)
                        {
                            PrStream stream = PdfReader.GetPdfObject(dictXObjects.Get(name)) as PrStream;
                            if (stream != null && PdfName.Image.Equals(stream.Get(PdfName.Subtype)))
                            {
                                System.Drawing.Image img = ReadImage(stream);
                                bColorImage |= img != null && img.Tag is bool && (bool)img.Tag;
                                // A null image is kept too, so the array has one entry per image
                                // XObject found.
                                lImages.Add(img);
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

        /// <summary>
        /// Appends a string operand, or each string in an array recursively; numbers, such as TJ
        /// kerning values, are skipped.
        /// </summary>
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

        /// <summary>
        /// The colour components of a colour space (1 gray, 3 RGB, 0 other); an indexed space
        /// gives its base's and its colour table.
        /// </summary>
        private static int Components(PdfObject csObject, out byte[] abLookup)
        {
            abLookup = null;
            PdfObject cs = PdfReader.GetPdfObject(csObject);
            if (PdfName.Devicegray.Equals(cs)) return 1;
            if (PdfName.Devicergb.Equals(cs)) return 3;
            PdfArray arr = cs as PdfArray;
            if (arr == null || arr.Size < 2) return 0;
            // The array's first item is the family name, which prints with its leading slash.
            string sFamily = arr.ArrayList[0].ToString();
            if (sFamily == "/CalGray") return 1;
            if (sFamily == "/CalRGB") return 3;
            if (sFamily == "/ICCBased")
            {
                PdfNumber n = ((PdfDictionary)PdfReader.GetPdfObject(arr.ArrayList[1])).GetAsNumber(PdfName.N);
                return n == null ? 0 : n.IntValue;
            }
            // An indexed space is [/Indexed base hival table]; for example, /Indexed /DeviceRGB
            // 255 with a 768-byte table gives 3 and that table, three bytes per index.
            if ((sFamily == "/Indexed" || sFamily == "/I") && arr.Size == 4)
            {
                byte[] abDummy;
                PdfObject table = PdfReader.GetPdfObject(arr.ArrayList[3]);
                // The table may be a stream or a string; GetStreamBytes gives the stream's decoded
                // bytes.
                abLookup = table is PrStream ? PdfReader.GetStreamBytes((PrStream)table) : ((PdfString)table).GetBytes();
                return Components(arr.ArrayList[1], out abDummy);
            }
            return 0;
        }

        /// <summary>
        /// The Tag of the bitmap tells whether it is in colour.
        /// </summary>
        private static System.Drawing.Image ReadImage(PrStream stream)
        {
            try
            {
                byte[] abLookup;
                int iComponents = Components(stream.Get(PdfName.Colorspace), out abLookup);
                // For an indexed space this tells whether the table entries are RGB, not the
                // samples.
                bool bRgb = iComponents == 3;
                PdfObject filter = stream.Get(PdfName.Filter);
                // A JPEG stream is passed to GDI+ undecoded; the filter may be a name or an array,
                // hence the substring test.
                if (filter != null && filter.ToString().Contains("DCTDecode"))
                {
                    Bitmap jpeg = new Bitmap(new MemoryStream(PdfReader.GetStreamBytesRaw(stream)));
                    jpeg.Tag = bRgb;
                    return jpeg;
                }
                int iWidth = stream.GetAsNumber(PdfName.Width).IntValue;
                int iHeight = stream.GetAsNumber(PdfName.Height).IntValue;
                int iBits = stream.GetAsNumber(PdfName.Bitspercomponent).IntValue;
                // Accepted are gray or RGB at 8 bits per sample, direct or indexed, and 1-bit
                // direct gray; anything else gives null.
                if (!(bRgb || iComponents == 1) || (iBits != 8 && !(iBits == 1 && abLookup == null && !bRgb)))
                {
                    return null;
                }
                byte[] abData = PdfReader.GetStreamBytes(stream);
                // Indexed samples take one byte per pixel whatever the table holds.
                int iSamples = bRgb && abLookup == null ? 3 : 1;
                // Rows start on a byte boundary: 10 pixels at 1 bit take (10*1*1+7)/8 = 2 bytes.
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
                            // Pixels are packed most significant bit first, so x = 10 reads byte
                            // o+1 shifted right by 5; a set bit becomes white.
                            r = g = b = (byte)(((abData[o + x / 8] >> (7 - x % 8)) & 1) != 0 ? 255 : 0);
                        }
                        else if (abLookup != null)
                        {
                            // Index 2 in an RGB table reads entries 6, 7 and 8.
                            int i = abData[o + x] * iComponents;
                            r = abLookup[i];
                            g = bRgb ? abLookup[i + 1] : r;
                            b = bRgb ? abLookup[i + 2] : r;
                        }
                        else if (bRgb)
                        {
                            r = abData[o + x * 3]; g = abData[o + x * 3 + 1]; b = abData[o + x * 3 + 2];
                        }
                        else
                        {
                            r = g = b = abData[o + x];
                        }
                        // Format24bppRgb keeps each pixel in blue, green, red order.
                        abRow[x * 3] = b; abRow[x * 3 + 1] = g; abRow[x * 3 + 2] = r;
                    }
                    // The whole stride is copied to the row's start, its padding bytes included.
                    Marshal.Copy(abRow, 0, bd.Scan0 + y * bd.Stride, abRow.Length);
                }
                bmp.UnlockBits(bd);
                bmp.Tag = bRgb;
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
