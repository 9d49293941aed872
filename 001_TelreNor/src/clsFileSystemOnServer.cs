/*
 * Answers whether a server path exists and how large it is, through the svcDDCServer web service.
 * The setters must be called before any query, because each query builds its URL and unlock check
 * from them. Every query opens its own connection through Connect, makes one web call and disposes
 * the connection. When no connection passes the check, FileExists gives false and FileSize gives
 * -1.
 */
using System;

namespace TelreNor
{
    /// <summary>Questions about files on the DDC server, each over a connection of its own.</summary>
    public class clsFileSystemOnServer
    {
        /// <summary>
        /// These fields have setters only; they are read just in Connect.
        /// </summary>
        private string m_sUnlockCode = string.Empty;
        private string m_sServerName = string.Empty;
        private bool m_bSecureWebSite;

        public string UnlockCode
        {
            set
            {
                m_sUnlockCode = value;
            }
        }

        public bool SecureWebSite
        {
            set
            {
                m_bSecureWebSite = value;
            }
        }

        public string ServerName
        {
            set
            {
                m_sServerName = value;
            }
        }

        public bool FileExists(string sServerPath)
        {
            using (TelreNor.svcDDCServer.Service svcDDCServer = Connect())
            {
                return svcDDCServer != null && svcDDCServer.FileExists(sServerPath);
            }
        }

        /// <summary>The size in bytes; -1 without a connection.</summary>
        public int FileSize(string sServerPath)
        {
            using (TelreNor.svcDDCServer.Service svcDDCServer = Connect())
            {
                return svcDDCServer != null ? svcDDCServer.FileSize(sServerPath) : -1;
            }
        }

        /// <summary>A connection that passed the unlock check (TearDown), or null.</summary>
        private TelreNor.svcDDCServer.Service Connect()
        {
            string sServerUrl = clsFileTransfer.GetUrlFromServerName(m_sServerName, m_bSecureWebSite);
            // Because the URL is passed by ref, InitServer can replace it; the local copy is
            // discarded after this call.
            TelreNor.svcDDCServer.Service svcDDCServer = clsFileTransfer.InitServer(ref sServerUrl, m_sUnlockCode);
            // A connection whose TearDown check returns false is disposed here, so callers only
            // ever see a usable service or null.
            if (svcDDCServer != null && !svcDDCServer.TearDown(m_sUnlockCode))
            {
                svcDDCServer.Dispose();
                svcDDCServer = null;
            }
            return svcDDCServer;
        }
    }
}
