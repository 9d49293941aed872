namespace System.IO
{
  /// <summary>
  /// Creates uniquely named, empty temporary files, in the system temp folder or in a given folder,
  /// with ".tmp" or a given extension.
  /// </summary>
  public static class DornenoTempFile
  {
    public static string GetTempFileName()
    {
      return GetTempFileName(Path.GetTempPath());
    }

    public static string GetTempFileName(string sDirectory)
    {
      return GetTempFileName(sDirectory, ".tmp");
    }

    /// <summary>
    /// The file is created empty so that no other caller gets the same name; the folder is created
    /// when it is missing.
    /// </summary>
    public static string GetTempFileName(string sDirectory, string sExtension)
    {
      if (string.IsNullOrEmpty(sDirectory))
        sDirectory = Path.GetTempPath();
      if (!Directory.Exists(sDirectory))
        Directory.CreateDirectory(sDirectory);
      if (!string.IsNullOrEmpty(sExtension) && !sExtension.StartsWith("."))
        sExtension = "." + sExtension;

      while (true)
      {
        string sFile = Path.Combine(sDirectory, "~DD" + Guid.NewGuid().ToString("N").Substring(0, 12) + sExtension);
        try
        {
          using (new FileStream(sFile, FileMode.CreateNew, FileAccess.Write)) { }
          return sFile;
        }
        catch (IOException) when (File.Exists(sFile))
        {
          // Taken in the meantime: try another name.
        }
      }
    }
  }
}
