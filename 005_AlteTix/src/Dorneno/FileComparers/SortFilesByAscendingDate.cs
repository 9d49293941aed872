using System;
using System.Collections.Generic;
using System.IO;

namespace Dorneno.FileComparers
{
  /// <summary>
  /// Orders file paths by their last write time, oldest first; files of the same time by name.
  /// </summary>
  public class SortFilesByAscendingDate : IComparer<string>
  {
    public int Compare(string x, string y)
    {
      int iCompare = File.GetLastWriteTimeUtc(x).CompareTo(File.GetLastWriteTimeUtc(y));
      return iCompare != 0 ? iCompare : string.Compare(x, y, StringComparison.OrdinalIgnoreCase);
    }
  }
}
