using System;

namespace TelreNor
{
    /// <summary>
    /// The command the host hands to a transfer: what is done with the document (view or edit),
    /// whom and which item it is for, and what the server said about it (its time, streaming,
    /// compression).
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class clsDDCCommand
    {
        public enum DDCCommandType
        {
            TYPE_VIEW = 1,
            TYPE_EDIT = 2
        }

        /// <summary>SOAP is the default (0): a transfer that is given no protocol uses it.</summary>
        public enum DDCFileTransferProtocol
        {
            DDCSoap = 0,
            DDCNonSoap = 1,
            DDCWebDAV = 2
        }

        public DDCCommandType CommandType { get; set; }
        public bool ServerSupportsStreaming { get; set; }
        public bool DisableCompression { get; set; }
        public bool IsScan { get; set; }
        public bool SecureWebsite { get; set; }

        /// <summary>The server's time of the document, "yyyy:M:d:H:m:s", in UTC or in server time.</summary>
        public string ServerTimeUTC { get; set; } = string.Empty;
        public string ServerTime { get; set; } = string.Empty;

        public string LocalPath { get; set; } = string.Empty;
        public string LocalBackupPath { get; set; } = string.Empty;
        public string ServerName { get; set; } = string.Empty;
        public string UserName { get; set; } = string.Empty;
        public string ItemKey { get; set; } = string.Empty;

        /// <summary>The four ids the server hands out with the command.</summary>
        public string[] Ids { get; set; } = new string[0];
    }
}
