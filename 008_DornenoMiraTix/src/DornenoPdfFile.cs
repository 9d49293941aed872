namespace Dorneno.MiraTix
{
	using System;
	using System.IO;
	using System.Drawing;
	using System.Diagnostics;
	using iTextSharp.text;
	using System.Reflection;
	using System.Collections;
	using System.Collections.Generic;
	using iTextSharp.text.pdf;
	using System.Runtime.InteropServices;

	public class DornenoPDFFile : IDisposable
	{
		private enum PDFToImageCompression
		{
			COMPRESSION_NONE = 1,
			COMPRESSION_CCITTRLE = 2, // CCITT modified Huffman RLE
			COMPRESSION_CCITTFAX3 = 3, // CCITT Group 3 fax encoding
			COMPRESSION_CCITTFAX4 = 4, // CCITT Group 4 fax encoding
			COMPRESSION_LZW = 5, // Lempel-Ziv  & Welch
			COMPRESSION_JPEG = 7, // JPEG DCT compression
			COMPRESSION_PACKBITS = 32773, // Macintosh RLE
		}

		#region PDFToImage
		[DllImport("pdf2image.dll", CharSet = CharSet.Auto)]
		private static extern uint PDFToImageConverter([MarshalAs(UnmanagedType.LPStr)] string FileName, [MarshalAs(UnmanagedType.LPStr)] string OutputName, IntPtr UserPassword, IntPtr OwnPassword, int xresolution, int yresolution, int bitcount, int compression, int quality, int grayscale, int multipage, int firstPage, int lastPage);

		[DllImport("pdf2image.dll", CharSet = CharSet.Auto)]
		private static extern int PDFToImageGetPageCount([MarshalAs(UnmanagedType.LPStr)] string FileName);

		[DllImport("pdf2image.dll", CharSet = CharSet.Auto)]
		private static extern bool PDFToImageIsColorPDF([MarshalAs(UnmanagedType.LPStr)] string FileName);

		[DllImport("pdf2image.dll", CharSet = CharSet.Auto)]
		private static extern int PDFToImageGetPageWidth([MarshalAs(UnmanagedType.LPStr)] string FileName, int page);

		[DllImport("pdf2image.dll", CharSet = CharSet.Auto)]
		private static extern int PDFToImageGetPageHeight([MarshalAs(UnmanagedType.LPStr)] string FileName, int page);

		[DllImport("pdf2image.dll", CharSet = CharSet.Ansi)]
		private static extern uint PDFToImageSetCode(string lpRegcode);

		private static string LicenseCode
		{
			get { return m_sLicenseCode; }
			set { m_sLicenseCode = value; }
		}
		#endregion

		internal const string AsposeLicResource = "Dorneno.MiraTix.Aspose.Total.lic";
		private string m_sFilename = String.Empty;
		private static string m_sLicenseCode = "PDF2IMAGE-LICENSE-CODE";
		private int m_iPages = -1;
		private bool m_bSplitPdfInTempFolder;

		public string FileName
		{
			get { return m_sFilename; }
			set { m_sFilename = value; }
		}

		private iTextSharp.text.pdf.PdfReader m_pdfReader = null;

		public bool SplitPdfInTempFolder
		{
			get { return m_bSplitPdfInTempFolder; }
			set { m_bSplitPdfInTempFolder = value; }
		}

		public int Pages
		{
			get
			{
				if (m_iPages == -1 && PDFReader != null)
				{
					// -1 marks "not yet counted". Once counted the value is cached and not reset
					// when the reader is closed or replaced.
					m_iPages = PDFReader.NumberOfPages;
				}
				return m_iPages;
			}
		}

		public PdfReader PDFReader
		{
			get
			{
				if (m_pdfReader == null)
				{
					// Opens lazily from FileName; it stays null if the file is missing or cannot
					// be read.
					OpenPdf(FileName);
				}
				return m_pdfReader;
			}
			set { m_pdfReader = value; }
		}

		static DornenoPDFFile()
		{
			try
			{
				Trace.WriteLine("Setting Aspose.Pdf.License");
				Aspose.Pdf.License aspLic = new Aspose.Pdf.License();
				using (Stream compStm = Assembly.GetExecutingAssembly().GetManifestResourceStream(AsposeLicResource))
				{
					aspLic.SetLicense(compStm);
				}
			}
			catch (Exception ex)
			{
				Trace.Write(ex);
			}
		}

		public DornenoPDFFile(string sFile)
		{
			OpenPdf(sFile);
		}

		public DornenoPDFFile()
		{
		}

		/// <summary>
		/// The finalizer closes the iTextSharp reader, which may hold an open file handle.
		/// </summary>
		~DornenoPDFFile()
		{
			Dispose();
		}

		public void Dispose()
		{
			if (m_pdfReader != null)
			{
				try
				{
					PDFReader.Close();
					PDFReader = null;
				}
				catch (Exception ex)
				{
					Trace.WriteLine(ex);
					PDFReader = null;
				}
			}
		}

		public bool OpenPdf()
		{
			return OpenPdf(FileName);
		}

		public bool OpenPdf(string sFile)
		{
			bool bReturn = false;

			try
			{
				if (File.Exists(sFile))
				{
					m_sFilename = sFile;
					// The null second argument passes no password, so encrypted files that need
					// one throw BadPasswordException and OpenPdf returns false without tracing.
					m_pdfReader = new iTextSharp.text.pdf.PdfReader(new iTextSharp.text.pdf.RandomAccessFileOrArray(sFile), null);
					bReturn = true;
				}
			}
			catch (BadPasswordException)
			{
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
			return bReturn;
		}

		public void ClosePdf()
		{
			Dispose();
		}

		public bool ExtractAndSavePdfPage(int iPageNumberToExtract, string sOutPdf)
		{
			try
			{
				if (PDFReader != null)
				{
					//Split PDF into single file
					using (Document tmpDoc = new Document(PDFReader.GetPageSizeWithRotation(iPageNumberToExtract)))
					{
						//Use a FileStream object to store the pages just extracted into a new PDF file
						using (FileStream tmpFileStream = new FileStream(sOutPdf, FileMode.Create))
						{
							using (PdfCopy copy = new PdfCopy(tmpDoc, tmpFileStream))
							{
								//Open the PDF document for making it ready for extraction
								tmpDoc.Open();
								//Get the page that needs to be extracted
								PdfImportedPage tmpPage = copy.GetImportedPage(PDFReader, iPageNumberToExtract);
								//Add the page to be extracted into the new PDF file
								copy.AddPage(tmpPage);
								//Close the PDF string writer that was extracted
								tmpDoc.Close();
								return true;
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Any iTextSharp failure, including an invalid page number, falls back to Aspose,
				// which reopens the file from m_sFilename.
				Trace.WriteLine(ex);
				// Try again using Aspose.Pdf
				return ExtractAndSavePdfPageUsingAspose(iPageNumberToExtract, sOutPdf);
			}
			return false;
		}

		private bool ExtractAndSavePdfPageUsingAspose(int iPageNumberToExtract, string sOutPdf)
		{
			try
			{
				//Create an object for the input PDF file
				using (Aspose.Pdf.Document newAsposeDoc = new Aspose.Pdf.Document(m_sFilename))
				{
					// Aspose pages are 1-based. Numbers above the page count return false, but
					// zero or a negative number throws and is caught below.
					if (newAsposeDoc.Pages.Count >= iPageNumberToExtract)
					{
						using (Aspose.Pdf.Document newDoc = new Aspose.Pdf.Document())
						{
							newDoc.Pages.Add(newAsposeDoc.Pages[iPageNumberToExtract]);
							newDoc.Save(sOutPdf);

							// don't use Trace.TraceInformation
							// Most likely the trace listener is a ConsoleTraceListener and Console will not be available anymore
							// when ASP.NET is shutting down while ImageWebservice is still serving (ur running on a second thread?)
							Trace.WriteLine(string.Format("Succesfully saved page {0} using Aspose.Pdf after iTextSharp failure", iPageNumberToExtract));
							return true;
						}
					}
				}

			}
			catch (Exception ex)
			{
				Trace.Write(ex);
				//Log the exception
			}
			return false;
		}

		/// <summary>
		/// Renders only page 1, as JPEG at quality 70 for color or as PNG otherwise. Returns null
		/// on any failure. The caller owns the returned stream, which is left positioned at its
		/// end.
		/// </summary>
		public static MemoryStream ConvertUnsupportedPageImage(string sPdfFile, bool bColorImage)
		{
			try
			{
				// Determine a suitable resolution based on the page dimensions
				int iPageWidth = PDFToImageGetPageWidth(sPdfFile, 1) * 4;
				int iPageHeight = PDFToImageGetPageHeight(sPdfFile, 1) * 4;
				int resolution = 4*72;

				long result = (long)iPageWidth * (long)iPageHeight;
				// Above 50 MPixel the resolution is scaled down by the square root of the ratio.
				// Example: 100 MPixel gives 288*sqrt(0.5) = 204 dpi.
				if (result > 50000000)
				{
					// Limit resolution, scale by the square root of 50000000/result.
					resolution = System.Convert.ToInt32(Math.Sqrt(50000000.0 / result) * resolution);
				}

				// Use Aspose to convert
				using (Aspose.Pdf.Document asposeDoc = new Aspose.Pdf.Document(sPdfFile))
				{
					MemoryStream stm = new MemoryStream();
					if (bColorImage)
					{
						// Jpeg with quality factor 70
						Aspose.Pdf.Devices.JpegDevice jpegDev = new Aspose.Pdf.Devices.JpegDevice(new Aspose.Pdf.Devices.Resolution(resolution), 70 /* quality */);
						jpegDev.Process(asposeDoc.Pages[1], stm);
					}
					else
					{
						// Use Png device
						Aspose.Pdf.Devices.PngDevice pngDevice = new Aspose.Pdf.Devices.PngDevice(new Aspose.Pdf.Devices.Resolution(resolution));
						pngDevice.Process(asposeDoc.Pages[1], stm);
					}
					return stm;
				}
			}
			catch (Exception ex)
			{
				Trace.Write(ex);
			}
			return null;
		}

		public bool MergePdfFiles(string[] saSourcePdfs, string sOutputPdf)
		{
			bool bReturn = false;
			PdfReader reader = null;
			Document document = null;
			PdfImportedPage page = null;
			PdfCopy writer = null;
			int n = 0;
			int iPagesInFile = 0;
			int iTotalPages = 0;
			List<System.util.INullValueDictionary<String, Object>> bookmarks = new List<System.util.INullValueDictionary<String, Object>>();
			IList<System.util.INullValueDictionary<String, Object>> currentBookmarks = null;

			// Merging needs at least two sources; fewer returns false without creating the output.
			if (saSourcePdfs.Length > 1)
			{
				try
				{
					for (n = 0; n < saSourcePdfs.Length; n++)
					{
						//Create a sourcereader containing the Pdf from which new pages are to be added
						reader = new PdfReader(saSourcePdfs[n]);
						reader.ConsolidateNamedDestinations();

						//Retrieve the number of pages in the Pdf file
						iPagesInFile = reader.NumberOfPages;

						//Retrieve bookmarks from the source PDF
						currentBookmarks = SimpleBookmark.GetBookmark(reader);

						if (n == 0)
						{
							//Create document to hold merged result
							document = new Document(reader.GetPageSizeWithRotation(1));

							//Create a writer that listens to the document and directs a Pdf stream to our outputfile
							writer = new PdfCopy(document, new FileStream(sOutputPdf, FileMode.Create));

							//Open the document for writing
							document.Open();

							// The bookmarks of later files are shifted by the pages already
							// copied. Example: if file 1 has 5 pages, a bookmark to page 2 of file
							// 2 moves to page 7.
							iTotalPages = iPagesInFile;
						}
						else
						{
							//Shift bookmark page numbers based on total page count
							if (currentBookmarks != null)
								SimpleBookmark.ShiftPageNumbers(currentBookmarks, iTotalPages, null);

							//Update the toal page count
							iTotalPages += iPagesInFile;
						}

						// Add the bookmarks of this source to the main list
						if (currentBookmarks != null)
							bookmarks.AddRange(currentBookmarks);

						// Copy the pages from the source
						for (int iPage = 1; iPage <= iPagesInFile; ++iPage)
						{
							page = writer.GetImportedPage(reader, iPage);
							writer.AddPage(page);
						}
						reader.Close();
					}

					//Add the bookmarks to the destination
					writer.Outlines = bookmarks;

					//Close the open document
					document.Close();

					bReturn = true;
				}
				catch (Exception ex)
				{
					Trace.WriteLine(ex);
				}
			}

			return bReturn;
		}

		public string SplitAllPdfPages()
		{
			return SplitAllPdfPages(-1);
		}

		public string SplitAllPdfPages(int iScanNumber)
		{
			string sReturn = string.Empty;
			try
			{
				if (PDFReader != null)
				{
					string sNewPdf = string.Empty;
					// Output pages are numbered from 000, e.g. "report.pdf" gives "report.000",
					// "report.001". The names get no .pdf extension and are joined with '|'.
					for (int i = 1; i <= Pages; i++)
					{
						if (iScanNumber == -1)
						{
							sNewPdf = GetScanPageFileName(Path.GetFileNameWithoutExtension(FileName), i - 1);
						}
						else
						{
							sNewPdf = GetScanPageFileName(iScanNumber.ToString(), i - 1);
						}
						if (SplitPdfInTempFolder)
						{
							sNewPdf = Path.Combine(Path.GetTempPath(), sNewPdf);
						}
						else
						{
							sNewPdf = Path.Combine(Path.GetDirectoryName(FileName), sNewPdf);
						}
						// The result is not checked, so the returned list can name files that were
						// never written.
						ExtractAndSavePdfPage(i, sNewPdf);
						sReturn = sReturn + sNewPdf + "|";
					}

					// Removes the trailing '|' separator.
					if (sReturn.Length > 0 && sReturn.IndexOf("|") > 0)
					{
						sReturn = sReturn.Substring(0, sReturn.Length - 1);
					}
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
			return sReturn;
		}

		private String GetScanPageFileName(string sFileName, int iExtension)
		{
			try
			{
				sFileName += ".";
				sFileName += iExtension.ToString("000");
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
			return sFileName;
		}

		public bool ExtractAndAppendPdfPage(int iPageNumber, string sOutPdf)
		{
			bool bReturn = false;
			try
			{
				// Check if both pdf files are present
				if (PDFReader != null && File.Exists(sOutPdf))
				{
					// Open the existing Pdf file
					PdfReader existing = new iTextSharp.text.pdf.PdfReader(sOutPdf);

					// Do a stream
					MemoryStream mem = new MemoryStream();

					// Create a new output document
					Document document = new Document(existing.GetPageSizeWithRotation(1));
					PdfCopy writer = new PdfCopy(document, mem);
					document.Open();

					// copy the original pages
					for (int p = 1; p <= existing.NumberOfPages; ++p)
					{
						writer.AddPage(writer.GetImportedPage(existing, p));
					}

					// Add the page to be appended
					writer.AddPage(writer.GetImportedPage(this.PDFReader, iPageNumber));

					// Close the document
					document.Close();

					// Close the existing file
					existing.Close();

					// Write the result back to the original
					using (FileStream fs = new FileStream(sOutPdf, FileMode.Create, FileAccess.ReadWrite))
					{
						using (BinaryWriter bWriter = new BinaryWriter(fs))
						{
							bWriter.Write(mem.ToArray());
						}
					}
					bReturn = true;
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
			return bReturn;
		}

		public string PDFToImageConvertor(string sOutputFile)
		{
			return PDFToImageConvertor(sOutputFile, false);
		}

		public string PDFToImageConvertor(string sOutputFile, bool bAlwaysCompressCCITTFAX4)
		{
			try
			{
				int iMaxWidth;
				int iMaxHeight;
				int iBitsPerPixel;
				int iPages;
				if (PDFReader != null && GetPdfImageData(out iPages, out iBitsPerPixel, out iMaxWidth, out iMaxHeight))
				{
					string sConvertedFile = PDFPageToImageConvertor(sOutputFile, 1,
						iBitsPerPixel, iMaxWidth, iMaxHeight, bAlwaysCompressCCITTFAX4, Pages);
					if (!File.Exists(sOutputFile) && File.Exists(sConvertedFile))
					{
						sOutputFile = sConvertedFile;
					}
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
			return sOutputFile;
		}

		public string PDFPageToImageConvertor(string sOutputFile, int iPage, int iBitsPerPixel, int iMaxWidth, int iMaxHeight)
		{
			return PDFPageToImageConvertor(sOutputFile, iPage, iBitsPerPixel, iMaxWidth, iMaxHeight, false, -1);
		}

        public string PDFPageToImageConvertor(string sOutputFile, int iPage, int iBitsPerPixel, int iMaxWidth, int iMaxHeight, bool bAlwaysCompressCCITTFAX4, int iLastPage = -1)
		{
			string sReturn = String.Empty;
			try
			{
				string sExt = Path.GetExtension(sOutputFile);
				string sTmpOutputFile = Path.Combine(Path.GetDirectoryName(sOutputFile), Path.GetFileNameWithoutExtension(sOutputFile));
				PDFToImageCompression compression = PDFToImageCompression.COMPRESSION_NONE;
				if (string.Compare(sExt, ".tif", true) == 0)
				{
					if (bAlwaysCompressCCITTFAX4)
					{
						compression = PDFToImageCompression.COMPRESSION_CCITTFAX4;
					}
					else
					{
						// CCITT Group 4 only encodes bilevel images, so deeper images use PackBits
						// instead. Formats other than .tif are left uncompressed.
						compression = (iBitsPerPixel > 1 ? PDFToImageCompression.COMPRESSION_PACKBITS : PDFToImageCompression.COMPRESSION_CCITTFAX4);
					}
				}
                // The native converter gets its license code before each use; PageHeight and
                // GetPdfImageData do the same.
                PDFToImageSetCode(LicenseCode);

				int iResolution = 300;

				// Determine a suitable resolution based on the page dimensions
				int iPageWidth = PDFToImageGetPageWidth(FileName, iPage);
				int iPageHeight = PDFToImageGetPageHeight(FileName, iPage);

                // Optionally determine a suitable resolution based on the requested dimensions 
                if (iPage > 0 && iMaxWidth > 0 && iMaxHeight > 0 && iPageWidth > 0 && iPageHeight > 0)
                {
                    // Resolution in dots per inch so that the page, measured in points at 72 per
                    // inch, reaches the requested pixel size. Example: 2480 px over a 595 pt width
                    // gives 2480*72/595 = 300.
                    int iResoWidth = (iMaxWidth*72) / iPageWidth;
                    int iResoHeight = (iMaxHeight*72) / iPageHeight;
                    // Taking the larger of the two ratios makes both requested dimensions
                    // reachable, so the image may exceed the other limit.
                    iResolution = Math.Max(iResoWidth, iResoHeight);
                    // round up the resolution in steps of 50.
                    iResolution = 50*((iResolution + 49)/50);
                }

                // Check if the resolution results in an image that's not too big to handle
                // or convert rapidly.
				if (iPageWidth > 0 && iPageHeight > 0)
				{
					int iWidth = iResolution*iPageWidth/72;
					int iHeight = iResolution*iPageHeight/72;

					// Check maximum image size for .tif and .jpg files
                    if (string.Compare(sExt, ".tif", true) == 0 || string.Compare(sExt, ".jpg", true) == 0)
                    {
                        // Set limit for black & white and color/grayscale images 
                        // and reduce resolution if the image exceeds the limit.
                        long lMaxImageSize = compression == PDFToImageCompression.COMPRESSION_CCITTFAX4 ? 
                            200000000L :    // 200 MPixel, b&w
                            50000000L;      // 50 MPixel, 256 gray or color
                        long lImageSize = (long)iWidth * (long)iHeight;
                        if (lImageSize > lMaxImageSize)
                        {
                            // decrease resolution
                            int iNewResolution = System.Convert.ToInt32(Math.Sqrt((double)lMaxImageSize / (double)lImageSize) * iResolution);
                            // Rounds the pixel count to whole megapixels for the trace message
                            // only; 1,500,000 pixels reports as 2.
                            int iNewMP = (int)((double)(lImageSize + 499999L) / 1000000.0);
                            Trace.WriteLine(string.Format("Image size is {0} x {1} pixels ({2} MP), larger than the allowed maximum for {3} images.", 
                                iWidth, iHeight, iNewMP, lMaxImageSize == 200000000L ? "black & white" : "color"));
                            Trace.WriteLine(string.Format("The image will be downsampled from {0} to {1} pixels per inch.", iResolution, iNewResolution));
                            iResolution = iNewResolution;
                        }
                    }
                    else
                    {
                        // limit of 4096 pixels in each direction for png files
                        if (iWidth > 4096)
                        {
                            // Resolution at which the page width is exactly 4096 pixels. If the
                            // height also exceeds 4096 the next check replaces this value, and
                            // because it reuses the height computed at the old resolution, the
                            // result may still be wider than 4096.
                            iResolution = 294912 / iPageWidth; // 294912 = 4096 * 72
                        }
                        if (iHeight > 4096)
                        {
                            iResolution = 294912 / iPageHeight;    // 294912 = 4096 * 72
                        }
                    }
				}
				else
				{
					// Page size could not be read, so fall back to one pixel per point.
					iResolution = 72;
				}

				// Page-numbered output name, e.g. "scan.tif" with page 3 becomes "scan0003.tif".
				// Any old file with that name is deleted first so its presence afterwards shows
				// that the converter wrote it.
				string sOutputTmpFile = sTmpOutputFile + iPage.ToString("d4") + sExt;
				if (File.Exists(sOutputTmpFile))
				{
					File.Delete(sOutputTmpFile);
				}
				// The converter only takes 1 bit or full color/grayscale depths, so 8 and 16 bit
				// sources are converted as 24 bit.
				if (iBitsPerPixel > 1 && iBitsPerPixel < 24)
				{
					// cannot request 4 bits per pixel, only 8 or 16,
					// so call convertor again with color/grayscale request.
					iBitsPerPixel = 24;
				}

                // convert
                if (iLastPage < iPage)
                {
                    iLastPage = iPage;
                }
                // multipage flag: 0=single page, 1=multi-page image
                PDFToImageConverter(FileName, sOutputFile, IntPtr.Zero, IntPtr.Zero, iResolution, iResolution, iBitsPerPixel, 
                    (int)compression, 70, 0, iLastPage > iPage ? 1 : 0, iPage, iLastPage);
                // wait for the converter to release the file
				System.Threading.Thread.Sleep(1);

				// The converter may write either the page-numbered name or the requested name
				// itself; the requested name is returned only when the numbered file does not
				// exist.
				if (File.Exists(sOutputFile) && !File.Exists(sOutputTmpFile))
				{
					sOutputTmpFile = sOutputFile;
				}
				sReturn = sOutputTmpFile;
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
			return sReturn;
		}

		public bool GetPdfImageData(out int iPages, out int iBitsPerPixel, out int iMaxWidth, out int iMaxHeight)
		{
			iPages = 0;
			iBitsPerPixel = 0;
			iMaxWidth = 0;
			iMaxHeight = 0;
			bool bReturn = false;
			try
			{
				if (PDFReader != null)
				{
					iPages = Pages;
					// Scans every object in the cross-reference table, not just page resources, so
					// unused images also count toward the maximum size and depth.
					for (int iXref = 0; iXref < PDFReader.XrefSize; iXref++)
					{
						PdfObject pdfObj = PDFReader.GetPdfObject(iXref);
						GetImageBitsPerPixel(pdfObj, ref iBitsPerPixel);
						GetImageDimensions(pdfObj, ref iMaxWidth, ref iMaxHeight);
					}
					bReturn = true;
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
			// If iTextSharp found no pages or no images, the native converter fills in the gaps.
			// Text-only files are then reported as 24 bit or 1 bit by whether they contain color.
			if (iPages == 0 || iBitsPerPixel == 0)
			{
				try
				{
					PDFToImageSetCode(LicenseCode);

					if (iPages == 0)
					{
						iPages = PDFToImageGetPageCount(FileName);
					}
					if (iBitsPerPixel == 0)
					{
						if (PDFToImageIsColorPDF(FileName))
						{
							iBitsPerPixel = 24;
						}
						else
						{
							iBitsPerPixel = 1;
						}
					}
					bReturn = true;
				}
				catch (Exception ex)
				{
					Trace.WriteLine(ex);
				}
			}

			return bReturn;

		}

		/// <summary>
		/// Gets the height of the specified page. This will always trigger the PDFToImage
		/// converter, so storing the result is advisable.
		/// </summary>
		/// <param name="iPage">The 1-b based page number.</param>
		/// <returns>Height in pt.</returns>
		public int PageHeight(int iPage)
		{
			try
			{
				PDFToImageSetCode(LicenseCode);
				return PDFToImageGetPageHeight(FileName, iPage);
			}
			catch (Exception ex)
			{
				Trace.Write(ex);
			}
			return 0;
		}

		private void GetImageBitsPerPixel(PdfObject obj, ref int iBitsPerPixel)
		{
			try
			{
				if (obj != null && obj is PdfDictionary)
				{
					PdfDictionary pdfDictObj = obj as PdfDictionary;
					if (pdfDictObj.Contains(PdfName.Subtype))
					{
						if (string.Compare(pdfDictObj.Get(PdfName.Subtype).ToString(), PdfName.Image.ToString(), true) == 0)
						{
							object oValue = pdfDictObj.Get(PdfName.Bitspercomponent);
							if (oValue != null)
							{
								// A non-numeric or negative value throws here and is only traced,
								// so that object is skipped.
								uint iValue = uint.Parse(oValue.ToString());

								// A value above 1 is taken as grayscale or color: anything up to 8
								// counts as 8, and an RGB color space counts as 24. The result
								// only ever raises the running maximum.
								if (iValue > 1)
								{
									// bits per component (i.e. per color) used to specify 1, 2 or 4bit black-white;
									// sort it out by assuming that a larger number than 1 indicates color or gray scale...
									if (iValue <= 8)
									{
										iValue = 8; // 256 shades of gray
									}

									// look for RGB 
									oValue = pdfDictObj.Get(PdfName.Colorspace);
									if (oValue != null && oValue.ToString().IndexOf("RGB") >= 0)
									{
										iValue = 24; // color
									}
								}
								if (iValue > iBitsPerPixel)
								{
									iBitsPerPixel = (int)iValue;
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
		}

		private void GetImageDimensions(PdfObject obj, ref int iMaxWidth, ref int iMaxHeight)
		{
			try
			{
				if (obj != null && obj is PdfDictionary)
				{
					PdfDictionary pdfDictObj = obj as PdfDictionary;
					if (pdfDictObj.Contains(PdfName.Subtype))
					{
						if (string.Compare(pdfDictObj.Get(PdfName.Subtype).ToString(), PdfName.Image.ToString(), true) == 0)
						{
							object oWidth = pdfDictObj.Get(PdfName.Width);
							object oHeight = pdfDictObj.Get(PdfName.Height);
							if (oWidth != null && oHeight != null)
							{
								int iWidth = (int)uint.Parse(oWidth.ToString());
								int iHeight = (int)uint.Parse(oHeight.ToString());
								if (iWidth > iMaxWidth)
								{
									iMaxWidth = iWidth;
								}
								if (iHeight > iMaxHeight)
								{
									iMaxHeight = iHeight;
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
		}

		public void RotatePage(int iPageNumber, int iDegrees, Stream strOutput)
		{
			try
			{
				if (PDFReader != null)
				{
					// The stamper is bound to the shared reader, and closing it writes the whole
					// document with the changed page dictionary to strOutput.
					PdfStamper pdfFileStamper = new PdfStamper(PDFReader, strOutput);
					PdfDictionary pageInfo = PDFReader.GetPageN(iPageNumber);
					int iRotation = iDegrees;
					PdfNumber rotate = pageInfo.GetAsNumber(PdfName.Rotate);
					if (rotate != null)
					{
						// Adds to any existing /Rotate and keeps the sum below 360. A page with no
						// /Rotate entry stores iDegrees unreduced, so a value of 360 or more is
						// written as it stands.
						iRotation += rotate.IntValue;
						iRotation %= 360;
					}

					pageInfo.Put(PdfName.Rotate, new PdfNumber(iRotation));
					pdfFileStamper.Close();
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex);
			}
		}

		/// <summary>
		/// Check if the Pdf file is corrupt by trying to open it, 
		/// read it, and find at least one page.
		/// </summary>
		/// <param name="sPdfFilePath">Path to file</param>
		/// <returns>true if corrupt and false if healthy</returns>
		public static bool IsCorruptPdf(string sPdfFilePath)
		{
			try
			{
				using (Stream stream = File.OpenRead(sPdfFilePath))
				{
					return IsCorruptPdf(stream);
				}
			}
			catch (Exception ex)
			{
				Trace.Write(ex);
			}
			return true;
		}
		
		/// <summary>
		/// The document counts as corrupt if parsing throws or it has no pages. The stream is
		/// disposed along with the reader.
		/// </summary>
		public static bool IsCorruptPdf(Stream pdfStream)
		{
			try
			{
				using (PdfReader reader = new PdfReader(pdfStream))
				{
					return reader.NumberOfPages == 0;
				}
			}
			catch (Exception ex)
			{
				Trace.Write(ex);
			}
			return true;
		}
	}
}
