using System;
using System.Net;

namespace TelreNor
{
    /// <summary>
    /// A WebClient that streams a body of known length without buffering it (uploads to
    /// DDCStream.axd), with 30-minute timeouts for large files.
    /// </summary>
    public class ExtendedWebClient : WebClient
    {
        private readonly long m_lContentLength;

        public ExtendedWebClient(long lContentLength)
        {
            m_lContentLength = lContentLength;
        }

        protected override WebRequest GetWebRequest(Uri uri)
        {
            HttpWebRequest webRequest = (HttpWebRequest)base.GetWebRequest(uri);
            webRequest.AllowWriteStreamBuffering = false;
            webRequest.ContentLength = m_lContentLength;
            webRequest.Timeout = 1800000;
            webRequest.ReadWriteTimeout = 1800000;
            return webRequest;
        }
    }
}
