using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using BitMiracle.LibTiff.Classic;
using TwainDotNet;
using Dorneno.Scanning;

namespace DornenoScanning
{
	/// <summary>
	/// The scan session: takes the pages of the TWAIN data source and writes them into the scan
	/// source folder, where the scan watcher picks them up.
	/// </summary>
	public class DornenoScanningApp
	{
		private Dictionary<string, string> m_dictValues = new Dictionary<string, string>();
		private DataSource m_DataSource;

		public string Language { get; set; }
		public bool StandAloneApp { get; set; }
		public bool ShowUserFullName { get; set; }
		public string ScanSource { get; set; }
		public string CurrentUserName { get; set; }
		public int BlankPageComplexity { get; set; }
		public int BlankPageComplexityColor { get; set; }

		/// <summary>
		/// Keeps a named value for the session; an empty name sets nothing.
		/// </summary>
		public void SetValue(string sName, string sValue, bool bOverwrite, int iReserved)
		{
			if (!String.IsNullOrEmpty(sName) && (bOverwrite || !m_dictValues.ContainsKey(sName)))
			{
				m_dictValues[sName] = sValue;
			}
		}

		/// <summary>
		/// Runs one scan session and returns when it is over. "%USER%" in the path is the current
		/// user (nothing when there is none). The batch file appears under its final name only
		/// once it is complete.
		/// </summary>
		public void StartScanner(DornenoScanType scanType, string sScanPath, bool bHidden)
		{
			string sFolder = sScanPath.Replace("%USER%", CurrentUserName ?? String.Empty);
			m_DataSource = DSM.OpenDefaultSource();
			List<Bitmap> lScanned = new List<Bitmap>(m_DataSource.Acquire(!bHidden));
			try
			{
				// 009's blank-page test with the server's thresholds; 0 (a hidden run) keeps every page.
				Imaging img = new Imaging { MaxEmptyPageComplexity = BlankPageComplexity, MaxEmptyPageComplexityColor = BlankPageComplexityColor };
				List<Bitmap> lPages = lScanned.FindAll(bmp => img.BitmapOpen(bmp) && !img.BitmapIsEmptyPage);
				System.Diagnostics.Trace.WriteLine(m_DataSource.Name + ": " + lPages.Count + " pages");
				if (lPages.Count == 0)
				{
					return;
				}
				Directory.CreateDirectory(sFolder);
				string sBatch = Path.Combine(sFolder, DateTime.Now.ToString("yyyyMMdd_HHmmss_fff"));
				WriteMultiPageTiff(lPages, sBatch + ".tmp");
				File.Move(sBatch + ".tmp", sBatch + ".tif");
			}
			finally
			{
				foreach (Bitmap bmp in lScanned)
				{
					bmp.Dispose();
				}
			}
		}

		public void Terminate()
		{
			if (m_DataSource != null)
			{
				m_DataSource.Dispose();
				m_DataSource = null;
			}
		}

		/// <summary>
		/// One 24-bit RGB page per directory, LZW compressed.
		/// </summary>
		private static void WriteMultiPageTiff(List<Bitmap> lPages, string sFile)
		{
			using (Tiff tif = Tiff.Open(sFile, "w"))
			{
				for (int iPage = 0; iPage < lPages.Count; iPage++)
				{
					Bitmap bmp = lPages[iPage];
					tif.SetField(TiffTag.IMAGEWIDTH, bmp.Width);
					tif.SetField(TiffTag.IMAGELENGTH, bmp.Height);
					tif.SetField(TiffTag.SAMPLESPERPIXEL, 3);
					tif.SetField(TiffTag.BITSPERSAMPLE, 8);
					tif.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB);
					tif.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
					tif.SetField(TiffTag.COMPRESSION, Compression.LZW);
					tif.SetField(TiffTag.ROWSPERSTRIP, 16);
					tif.SetField(TiffTag.SUBFILETYPE, FileType.PAGE);
					tif.SetField(TiffTag.PAGENUMBER, iPage, lPages.Count);
					BitmapData bd = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
					byte[] abRow = new byte[bmp.Width * 3];
					for (int y = 0; y < bmp.Height; y++)
					{
						Marshal.Copy(bd.Scan0 + y * bd.Stride, abRow, 0, abRow.Length);
						for (int x = 0; x < abRow.Length; x += 3)
						{
							byte b = abRow[x];
							abRow[x] = abRow[x + 2];
							abRow[x + 2] = b;
						}
						tif.WriteScanline(abRow, y);
					}
					bmp.UnlockBits(bd);
					tif.WriteDirectory();
				}
			}
		}
	}
}
