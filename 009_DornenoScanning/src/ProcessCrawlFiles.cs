using System;
using System.Collections.Generic;
using System.IO;

namespace Dorneno.Scanning
{
    /// <summary>
    /// Remembers the files a crawl has seen and lets a file be processed only once it has stayed
    /// unchanged for the delay, so that a file still being written is left alone.
    /// </summary>
    public class ProcessCrawlFiles
    {
        private readonly TimeSpan m_tsDelay;
        private readonly Dictionary<string, DateTime> m_dictLastChange = new Dictionary<string, DateTime>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, long> m_dictSize = new Dictionary<string, long>(StringComparer.OrdinalIgnoreCase);

        public ProcessCrawlFiles(TimeSpan tsDelay)
        {
            m_tsDelay = tsDelay;
        }

        /// <summary>
        /// The first sight of a file, and every change of its size or write time, starts the delay
        /// again.
        /// </summary>
        public bool MayProcessFile(string sFile)
        {
            FileInfo fi = new FileInfo(sFile);
            if (!fi.Exists)
            {
                RemoveCrawlFile(sFile);
                return false;
            }
            DateTime dtNow = DateTime.UtcNow;
            long lSize;
            DateTime dtLastChange;
            if (!m_dictLastChange.TryGetValue(sFile, out dtLastChange) || !m_dictSize.TryGetValue(sFile, out lSize) || lSize != fi.Length || fi.LastWriteTimeUtc > dtLastChange)
            {
                dtLastChange = fi.LastWriteTimeUtc > dtNow ? fi.LastWriteTimeUtc : dtNow;
                m_dictLastChange[sFile] = dtLastChange;
                m_dictSize[sFile] = fi.Length;
            }
            return dtNow - dtLastChange >= m_tsDelay;
        }

        public void RemoveCrawlFile(string sFile)
        {
            m_dictLastChange.Remove(sFile);
            m_dictSize.Remove(sFile);
        }
    }
}
