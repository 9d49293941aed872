using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace Dorneno
{
  /// <summary>
  /// The client's security helpers: the reversible encryption of identities and codes, and the
  /// "Dz" container in which files travel to and from the server when they are not streamed.
  /// A Dz container is the file's bytes in GZip form.
  /// </summary>
  public static class DornenoSec
  {
    private const string DEFAULTKEY = "DORNENO";

    /// <summary>Encrypts with the default key.</summary>
    public static string DornenoEncrypt(string sClear)
    {
      string sKey = string.Empty;
      return DornenoEncrypt(sClear, ref sKey);
    }

    /// <summary>
    /// Each UTF-8 byte of the text is combined with the key and its position, and written as two
    /// hex digits. An empty key becomes the default key, which is handed back.
    /// </summary>
    public static string DornenoEncrypt(string sClear, ref string sKey)
    {
      if (string.IsNullOrEmpty(sKey))
        sKey = DEFAULTKEY;
      if (string.IsNullOrEmpty(sClear))
        return string.Empty;

      byte[] abClear = Encoding.UTF8.GetBytes(sClear);
      StringBuilder sbResult = new StringBuilder(abClear.Length * 2);
      for (int i = 0; i < abClear.Length; i++)
        sbResult.Append((abClear[i] ^ KeyByte(sKey, i)).ToString("X2"));
      return sbResult.ToString();
    }

    /// <summary>
    /// The inverse of DornenoEncrypt with the default key: for values the client encrypted itself
    /// (the automatic-login token). Text that is no even-length hex string gives an empty string.
    /// </summary>
    public static string DornenoDecrypt(string sEncrypted)
    {
      if (string.IsNullOrEmpty(sEncrypted) || sEncrypted.Length % 2 != 0)
        return string.Empty;

      byte[] abClear = new byte[sEncrypted.Length / 2];
      for (int i = 0; i < abClear.Length; i++)
      {
        byte bEncrypted;
        if (!byte.TryParse(sEncrypted.Substring(i * 2, 2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, out bEncrypted))
          return string.Empty;
        abClear[i] = (byte)(bEncrypted ^ KeyByte(DEFAULTKEY, i));
      }
      return Encoding.UTF8.GetString(abClear);
    }

    private static byte KeyByte(string sKey, int iPosition)
    {
      return (byte)(sKey[iPosition % sKey.Length] + iPosition * 7);
    }

    private static uint[] s_auCrcTable;

    /// <summary>
    /// The CRC-32 (IEEE 802.3, as in ZIP) of the text's UTF-8 bytes, as a signed number, so that it
    /// survives ToString and Convert.ToInt32. Nothing counts as an empty text.
    /// </summary>
    public static int DornenoCrc32(string sText)
    {
      if (s_auCrcTable == null)
      {
        uint[] auTable = new uint[256];
        for (uint n = 0; n < 256; n++)
        {
          uint c = n;
          for (int k = 0; k < 8; k++)
            c = (c & 1) != 0 ? 0xEDB88320u ^ (c >> 1) : c >> 1;
          auTable[n] = c;
        }
        s_auCrcTable = auTable;
      }

      uint uCrc = 0xFFFFFFFFu;
      foreach (byte b in Encoding.UTF8.GetBytes(sText ?? string.Empty))
        uCrc = s_auCrcTable[(uCrc ^ b) & 0xFF] ^ (uCrc >> 8);
      return unchecked((int)(uCrc ^ 0xFFFFFFFFu));
    }

    /// <summary>
    /// The server's DISABLECOMPRESSION setting as the client last received it (the value of
    /// ServerConn.DisableCompression). It is kept for the callers that hand it on; the Dz
    /// container that CompressFile writes does not depend on it, because the server only takes
    /// Dz containers.
    /// </summary>
    public static int DisableCompression { get; set; }

    #region Word wrap

    private static readonly object s_oWrapLock = new object();
    private static Font s_fntWrap;
    private static Bitmap s_bmpWrap;
    private static Graphics s_gWrap;

    /// <summary>
    /// Prepares DornenoWrap to measure text in the font given; false when the font is Nothing or
    /// text cannot be measured here. Pair each successful call with DornenoWrapTerminate.
    /// </summary>
    public static bool DornenoWrapInit(Font fnt)
    {
      lock (s_oWrapLock)
      {
        ReleaseWrap();
        if (fnt == null)
          return false;
        try
        {
          s_bmpWrap = new Bitmap(1, 1);
          s_gWrap = Graphics.FromImage(s_bmpWrap);
          s_gWrap.PageUnit = GraphicsUnit.Pixel;
          s_fntWrap = fnt;
          return true;
        }
        catch (Exception ex)
        {
          System.Diagnostics.Trace.WriteLine(ex);
          ReleaseWrap();
          return false;
        }
      }
    }

    /// <summary>
    /// Breaks the text into lines of at most lWidth pixels in the font given to DornenoWrapInit,
    /// at spaces; a word wider than that keeps a line of its own. Line breaks already in the text
    /// stay. Lines are joined with CR LF. Without DornenoWrapInit the text comes back as it is.
    /// </summary>
    public static string DornenoWrap(string sIn, int lWidth)
    {
      if (string.IsNullOrEmpty(sIn))
        return sIn ?? string.Empty;

      lock (s_oWrapLock)
      {
        if (s_gWrap == null)
          return sIn;

        StringBuilder sbResult = new StringBuilder(sIn.Length + 16);
        string[] asParagraphs = sIn.Replace("\r\n", "\n").Split('\n');
        for (int p = 0; p < asParagraphs.Length; p++)
        {
          if (p > 0)
            sbResult.Append("\r\n");

          string sLine = string.Empty;
          foreach (string sWord in asParagraphs[p].Split(' '))
          {
            string sCandidate = sLine.Length == 0 ? sWord : sLine + " " + sWord;
            if (sLine.Length > 0 && TextWidth(sCandidate) > lWidth)
            {
              sbResult.Append(sLine).Append("\r\n");
              sLine = sWord;
            }
            else
            {
              sLine = sCandidate;
            }
          }
          sbResult.Append(sLine);
        }
        return sbResult.ToString();
      }
    }

    /// <summary>Ends what DornenoWrapInit began.</summary>
    public static void DornenoWrapTerminate()
    {
      lock (s_oWrapLock)
      {
        ReleaseWrap();
      }
    }

    private static float TextWidth(string sText)
    {
      return s_gWrap.MeasureString(sText, s_fntWrap, PointF.Empty, StringFormat.GenericTypographic).Width;
    }

    private static void ReleaseWrap()
    {
      if (s_gWrap != null)
        s_gWrap.Dispose();
      if (s_bmpWrap != null)
        s_bmpWrap.Dispose();
      s_gWrap = null;
      s_bmpWrap = null;
      s_fntWrap = null;
    }

    #endregion

    /// <summary>Packs a file into a Dz container; false when the source cannot be read.</summary>
    public static bool CompressFile(string sSource, string sTarget)
    {
      try
      {
        byte[] abData = File.ReadAllBytes(sSource);
        using (FileStream fsTarget = new FileStream(sTarget, FileMode.Create, FileAccess.Write))
        using (GZipStream gzTarget = new GZipStream(fsTarget, CompressionMode.Compress))
        {
          gzTarget.Write(abData, 0, abData.Length);
        }
        return true;
      }
      catch (Exception ex)
      {
        System.Diagnostics.Trace.WriteLine(ex);
        return false;
      }
    }

    /// <summary>
    /// Unpacks a Dz container into the target, which may be the container itself; false when the
    /// source is no container or cannot be read.
    /// </summary>
    public static bool ExtractFile(string sSource, string sTarget)
    {
      try
      {
        byte[] abData;
        using (FileStream fsSource = File.OpenRead(sSource))
        using (GZipStream gzSource = new GZipStream(fsSource, CompressionMode.Decompress))
        using (MemoryStream msData = new MemoryStream())
        {
          gzSource.CopyTo(msData);
          abData = msData.ToArray();
        }
        File.WriteAllBytes(sTarget, abData);
        return true;
      }
      catch (Exception ex)
      {
        System.Diagnostics.Trace.WriteLine(ex);
        return false;
      }
    }

    /// <summary>Whether the file begins as a Dz container does (the GZip header); false when it cannot be read.</summary>
    public static bool IsValidDzFile(string sFile)
    {
      try
      {
        byte[] abHeader = new byte[3];
        using (FileStream fsFile = File.OpenRead(sFile))
        {
          if (fsFile.Read(abHeader, 0, 3) < 3)
            return false;
        }
        return abHeader[0] == 0x1F && abHeader[1] == 0x8B && abHeader[2] == 8;
      }
      catch (Exception ex)
      {
        System.Diagnostics.Trace.WriteLine(ex);
        return false;
      }
    }
  }
}
