using System;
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

    private static byte KeyByte(string sKey, int iPosition)
    {
      return (byte)(sKey[iPosition % sKey.Length] + iPosition * 7);
    }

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
  }
}
