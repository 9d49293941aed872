/*
 * Moves one document between a local path and a server by one of three routes, which
 * TransferProtocol chooses: a SOAP web service with HTTP block transfer by default, plain file
 * copies for DDCNonSoap, or HTTP GET and PUT for DDCWebDAV. Download and Upload pick the route,
 * and the SOAP route gets a token-bearing service proxy from InitServer. That proxy shares one
 * static cookie container with the streaming HTTP requests. Downloaded bytes go to a temporary
 * file and are then unpacked or moved into ClientPath, sometimes after a timestamp check against
 * the local copy; uploads pack ClientPath into a temporary file and send it in blocks whose size
 * comes from the registry. SecureWebSite must be set before ServerName, because the URL is built
 * when the name is assigned. LockFile, UnlockFile and RetryUnlockFiles manage server locks,
 * keeping pending unlocks as registry entries.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using Microsoft.Win32;
using System.Resources;
using System.ComponentModel;
using System.IO;
using System.Net;
using System.Threading;
using System.Windows.Forms;

using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Collections.Generic;
using System.Net.Security;
using System.Text;
namespace TelreNor
{
    /// <summary>
    /// Visible to COM under this fixed GUID, so registered COM clients find the class by that
    /// identifier; a new GUID needs the class registered again.
    /// </summary>
    [Guid("B724C45C-2BE6-4685-B6FC-EE3427D11EBA")]
    [ComVisible(true)]
    public class clsFileTransfer
    {

        /// <summary>
        /// Static, so the one-time set-up in Initialize runs once per process rather than once per
        /// instance.
        /// </summary>
        private static bool m_bInitialized = false;
        private static string m_sLastError = String.Empty;
        /// <summary>
        /// Static reader for message-box and progress texts. It is taken from
        /// clsMain.ResourceReader when the type is first used, and Initialize fills it if it was
        /// still null then.
        /// </summary>
        private static System.Resources.ResourceManager m_ResReader = clsMain.ResourceReader;
        /// <summary>
        /// Guards every frmProgress call in Download and Upload; when it is false, frmProg stays
        /// null and none of those calls run.
        /// </summary>
        private bool m_bShowInterface;
        private bool m_bSecureWebsite;
        /// <summary>
        /// Only the five-argument constructor sets this, by casting a plain integer; otherwise it
        /// keeps the enum's default. Download compares it with TYPE_VIEW to decide on a second,
        /// in-place extraction.
        /// </summary>
        private clsDDCCommand.DDCCommandType m_DDCCmdType;
        /// <summary>
        /// Selects the route in Download and Upload. Every value except DDCNonSoap and DDCWebDAV,
        /// the default included, uses the SOAP web service.
        /// </summary>
        private clsDDCCommand.DDCFileTransferProtocol m_transferProtocol;
        /// <summary>
        /// Block size used when the DDCBlockSize registry value is absent. 262144 bytes is 256 KiB,
        /// so a 1,000,000-byte file moves in four blocks, and the last one holds 213,568 bytes.
        /// </summary>
        private const int DEFAULT_BLOCK_SIZE = 262144;

        /// <summary>
        /// Optional command data. Download and CompressFile test it for null and then fall back to
        /// the non-streaming, packed handling. The SOAP route of Upload reads it without a test, so
        /// it must be set before that call.
        /// </summary>
        private clsDDCCommand m_DDCCommand;
        /// <summary>
        /// One container for the whole process. InitServer gives it to each service proxy, and the
        /// streaming download and upload copy its cookies for the service URL into their own
        /// request headers, so cookies stored from service responses also go with the stream
        /// requests.
        /// </summary>
        private static System.Net.CookieContainer m_cookieJar  = new System.Net.CookieContainer() ;

        /// <summary>
        /// Service proxy of a SOAP Download in progress. It is disposed and set to null on each
        /// return after it is created. AbortDDCServerProcess can reach a transfer only through this
        /// field.
        /// </summary>
        private TelreNor.svcDDCServer.Service m_svcDDCServer;
        /// <summary>
        /// Suppresses only the server-file-not-found box of the SOAP Download; the file-not-found
        /// boxes of the copy and WebDAV routes are shown regardless.
        /// </summary>
        private bool m_bHideFileNotFoundDDCMessage;
        /// <summary>
        /// Holds the full .asmx service URL, not the bare server name. InitServer may replace it
        /// through its ref parameter with the fallback URL that answered, so later calls on this
        /// instance go straight to that URL.
        /// </summary>
        private string m_sServerUrl = string.Empty;
        private string m_sServerPath = string.Empty;
        private string m_sClientPath = string.Empty;
        /// <summary>
        /// Always holds the form produced by the UnlockCode setter, and RegisterLock copies that
        /// same form into registry lock entries.
        /// </summary>
        private string m_sUnlockCode = string.Empty;

        /// <summary>
        /// Since the field is static, a new container affects every instance and every later
        /// InitServer call.
        /// </summary>
        internal static System.Net.CookieContainer CookieJar
        {
            get
            {
                return m_cookieJar;
            }
            set
            {
                m_cookieJar = value;
            }
        }

        /// <summary>
        /// Leaves the paths, URL and unlock code empty and m_bShowInterface false. The properties
        /// must therefore be set before a transfer, and no progress window appears unless
        /// ShowInterface(true) is called. Initialize is not called here, but each transfer method
        /// calls it.
        /// </summary>
        public clsFileTransfer()
        {
            clsDDCTrace.Trace("clsFileTransfer", "File Transfer Initiated From VB");
            clsMain.LoadAssemblies();
        }
        /// <summary>
        /// The URL is built here from the name and the secure flag, so changing only SecureWebSite
        /// later leaves it as it is. The progress window starts as wanted and is then narrowed: it
        /// needs NT 5.1 or later, and a HideProgressWindow registry value other than 1.
        /// </summary>
        public clsFileTransfer(string sServerPath, string sClientPath, string sServerName, bool bSecureWebServer)
        {
            m_sServerPath = sServerPath;
            m_sClientPath = sClientPath;
            m_bSecureWebsite = bSecureWebServer;
            m_sServerUrl = GetUrlFromServerName(sServerName, m_bSecureWebsite);

            m_bShowInterface = true;

            m_bShowInterface = m_bShowInterface && IsWinXpOrLater();
            m_bShowInterface = m_bShowInterface && !HideProgressWindow();

            clsDDCTrace.Trace("clsFileTransfer", "File Transfer Initiated", "Server Path = " + sServerPath);
            clsDDCTrace.Trace("clsFileTransfer", "File Transfer Initiated", "Client Path = " + sClientPath);
            clsDDCTrace.Trace("clsFileTransfer", "File Transfer Initiated", "Server URL = " + m_sServerUrl);

            Initialize();
        }

        /// <summary>
        /// Reads DDCBlockSize and falls back to the constant for a missing key, a missing value, or
        /// any error, including a value that does not convert to int. Download, WebDAVDownload and
        /// Upload read the same value through GetRegSetting.
        /// </summary>
        private int BlockSize
        {
            get
            {
                int iBlockSize;
                try
                {
                    // Registry key names are not case-sensitive, so this opens the same Settings
                    // key that GetRegSetting and HideProgressWindow open with different casing.
                    RegistryKey regkey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\dorneno\\Settings");

                    if (regkey == null)
                    {
                        iBlockSize = DEFAULT_BLOCK_SIZE;
                    }
                    else
                    {
                        // GetValue returns the supplied default for a missing value. For a
                        // non-numeric string, Convert.ToInt32 throws, and the catch below turns
                        // that into the default.
                        Object o = regkey.GetValue("DDCBlockSize", (Object)DEFAULT_BLOCK_SIZE);

                        iBlockSize = System.Convert.ToInt32(o);
                    }
                }
                catch
                {
                    iBlockSize = DEFAULT_BLOCK_SIZE;
                }

                return iBlockSize;
            }
        }

        /// <summary>
        /// Only an integer value of exactly 1 hides the window. A missing key, a missing value, a
        /// value that does not convert, or a registry error all give false, and only the registry
        /// error is logged.
        /// </summary>
        private bool HideProgressWindow()
        {
            bool bHide = false;

            try
            {
                RegistryKey regkey = Registry.LocalMachine.OpenSubKey("Software\\Dorneno\\Settings");

                if (regkey != null)
                {
                    Object o = regkey.GetValue("HideProgressWindow");

                    if (o != null)
                    {
                        try
                        {
                            int i = Convert.ToInt32(o);

                            bHide = (i == 1);
                        }
                        catch
                        {
                        }
                    }

                    regkey.Close();
                }
            }
            catch (Exception exc)
            {
                clsDDCTrace.LogError("clsFileTransfer", exc);
            }

            return bHide;
        }

        /// <summary>
        /// The four-argument constructor runs first, building the URL and the progress decision;
        /// then the command type is stored from the integer with no range check.
        /// </summary>
        public clsFileTransfer(string sServerPath, string sClientPath, string sServerName, bool bSecureWebServer, int iDDCCmd)
            : this(sServerPath, sClientPath, sServerName, bSecureWebServer)
        {
            m_DDCCmdType = (clsDDCCommand.DDCCommandType)iDDCCmd;
        }

        public clsDDCCommand DDCCommand
        {
            get
            {
                return m_DDCCommand;
            }
            set
            {
                m_DDCCommand = value;
            }
        }


        /// <summary>
        /// This is true for NT 5.1 or any later version.
        /// </summary>
        private bool IsWinXpOrLater()
        {
            // Version 5.0 fails the minor-version test and 5.1 passes it; any major version of 6
            // or more passes on the major test alone; non-NT platforms return false.
            if (Environment.OSVersion.Platform == PlatformID.Win32NT)
                if (Environment.OSVersion.Version.Major > 5 || (Environment.OSVersion.Version.Major == 5 && Environment.OSVersion.Version.Minor > 0))
                {
                    return true;
                }
            return false;
        }

        /// <summary>
        /// Overrides the constructor's OS and registry decision. Upload forces the field back to
        /// false at its start, so this affects only the SOAP Download route, the one that uses the
        /// progress window.
        /// </summary>
        public void ShowInterface(bool bShowInterface)
        {
            m_bShowInterface = bShowInterface;
        }

        /// <summary>
        /// Used only when ServerName is assigned; changing it afterwards leaves the already built
        /// URL as it is.
        /// </summary>
        public bool SecureWebSite
        {
            get
            {
                return m_bSecureWebsite;
            }
            set
            {
                m_bSecureWebsite = value;
            }
        }

        public clsDDCCommand.DDCFileTransferProtocol TransferProtocol
        {
            get
            {
                return m_transferProtocol;
            }
            set
            {
                m_transferProtocol = value;
            }
        }
        /// <summary>
        /// Base URL that WebDAVServerExists probes with PROPFIND before a WebDAV download; the file
        /// itself is fetched from ServerPath, not from this URL.
        /// </summary>
        string m_sWebDAV = string.Empty;

        public string WebDAV
        {
            get
            {
                return m_sWebDAV;
            }
            set
            {
                m_sWebDAV = value;
            }
        }

        /// <summary>
        /// The first call fills a missing resource reader and sets the static flag. Later calls do
        /// nothing, even when the reader is still null.
        /// </summary>
        private static void Initialize()
        {
            if (m_bInitialized == false)
            {
                if (m_ResReader == null)
                {
                    m_ResReader = clsMain.ResourceReader;
                }



                m_bInitialized = true;
            }
        }

        /// <summary>
        /// What this holds depends on the route: a server-side path passed to the service for SOAP,
        /// a file path opened directly for DDCNonSoap, and an HTTP URL for DDCWebDAV.
        /// </summary>
        public string ServerPath
        {
            set
            {
                m_sServerPath = value;
            }

            get
            {
                return m_sServerPath;
            }
        }

        public string ClientPath
        {
            set
            {
                m_sClientPath = value;
            }

            get
            {
                return m_sClientPath;
            }
        }

        /// <summary>
        /// The setter turns a server name into the service URL using the current SecureWebSite
        /// value, and the getter returns that URL, not the name given. An empty or blank name
        /// yields an empty URL, and the SOAP transfers then fail their input check.
        /// </summary>
        public string ServerName
        {
            set
            {
                m_sServerUrl = GetUrlFromServerName(value, m_bSecureWebsite);
            }

            get
            {
                return m_sServerUrl;
            }
        }


        /// <summary>
        /// Requests the older version and, on success, marks the local result read-only on each
        /// route.
        /// </summary>
        public bool DownloadOldVersion()
        {
            return Download(true, true);
        }

        public bool Download()
        {
            return Download(false, false);
        }


        public bool Download(bool bMakeReadOnly)
        {
            return Download(bMakeReadOnly, false);
        }

        /// <summary>
        /// CorrectMsgFileName runs before the route is chosen, so every route sees a ClientPath
        /// that may have been renamed. The SOAP route connects through InitServer and fetches the
        /// file in blocks into a temporary file. It then runs an optional version check, unpacks or
        /// moves the file to ClientPath, and for edits sets the server timestamp. It returns true
        /// only when ClientPath exists after unpacking.
        /// </summary>
        private bool Download(bool bMakeReadOnly, bool bIsOldVersion)
        {
            CorrectMsgFileName();

            // The copy and WebDAV routes return here, before Initialize and before any progress
            // window; each calls Initialize itself.
            if (TransferProtocol == clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap)
            {
                return NonSOAPDownload(bMakeReadOnly, bIsOldVersion);
            }
            else if (TransferProtocol == clsDDCCommand.DDCFileTransferProtocol.DDCWebDAV)
            {
                return WebDAVDownload(bMakeReadOnly, bIsOldVersion);
            }

            frmProgress frmProg = null;

            Initialize();

            clsDDCTrace.Trace("Download", "Before Download", "Server path: " + m_sServerPath + " Client Path: " + m_sClientPath);

            // All three strings must be non-empty. Otherwise the else branch below only traces and
            // fades any window, and false is returned without contacting the server.
            if (m_sServerPath.Length > 0 && m_sClientPath.Length > 0 && m_sServerUrl.Length > 0)
            {
                // Read once per call, so a changed registry value takes effect on the next
                // download.
                int iBlockSize = GetRegSetting("DDCBlockSize", DEFAULT_BLOCK_SIZE);

                if (m_bShowInterface)
                {
                    frmProg = new frmProgress();
                    frmProg.SetProgress(GetStatusText("packing"), 0);
                    frmProg.FadeIn();
                }

                // InitServer may rewrite m_sServerUrl through ref to the fallback URL that gave a
                // token, so both download URLs built below derive from the URL that worked. After
                // a failed connect it returns null and has already shown an error box.
                m_svcDDCServer = InitServer(ref m_sServerUrl, UnlockCode);

                // Both a proxy and a true result from its TearDown call with the unlock code are
                // needed; if either is missing, the method traces "Security Issue" and falls to
                // the failure exit.
                if (m_svcDDCServer != null && m_svcDDCServer.TearDown(UnlockCode))
                {
                    clsDDCTrace.Trace("Download", "Server Connection Established");

                    // Raw server bytes land here first; ClientPath is written only later, by a
                    // move or an extraction from this file.
                    string sTempTargetPath = Global.GetTempFileName();
                    try
                    {

                        if (m_bShowInterface)
                        {
                            frmProg.SetProgress(GetStatusText("downloading"), 0);
                        }

                        System.Net.WebClient webdownload = new System.Net.WebClient();
                        // With a DDCCommand, this adds its first four ids, the server path, the
                        // user name and the item key as headers; without one it adds nothing.
                        AddDDCCommandInfoInRequestHeader(webdownload);


                        long iSize = 0;
                        System.IO.Stream datadown;

                        string downloadURL = string.Empty;

                        // A streaming server is read with a direct HTTP GET of its handler. Any
                        // other server first prepares the file through a SOAP call that returns
                        // the file's name and size.
                        if ((DDCCommand != null && DDCCommand.ServerSupportsStreaming))
                        {
                            // WebClient has no cookie container of its own, so the shared
                            // container's cookies for the service URL are copied into the header
                            // by hand.
                            webdownload.Headers.Add(HttpRequestHeader.Cookie, m_cookieJar.GetCookieHeader(new System.Uri(m_sServerUrl)));
                            // The whole URL is lowercased before the replace, so the match ignores
                            // case: .../DDCServer/Service.asmx becomes .../ddcserver/service.asmx
                            // and then .../DDCStream.axd. A URL without that segment stays
                            // unchanged apart from its case.
                            downloadURL = m_sServerUrl.ToLower().Replace(@"ddcserver/service.asmx", @"DDCStream.axd");
                            clsDDCTrace.Trace("Download", "Starting Download", "URL = " + downloadURL + " Target = " + sTempTargetPath);

                            datadown = webdownload.OpenRead(downloadURL);
                            // The size comes only from the Content-Length header. A response
                            // without it makes long.Parse throw, and the outer catch logs that.
                            iSize = long.Parse(webdownload.ResponseHeaders["Content-Length"]);
                        }
                        else
                        {
                            string sFileOnServer = "";
                            try
                            {
                                // The service call fills iSize through ref and returns the name of
                                // the file it prepared.
                                if (bIsOldVersion)
                                {
                                    sFileOnServer = m_svcDDCServer.DownloadOldVersion(m_sServerPath, ref iSize);
                                }
                                else
                                {
                                    sFileOnServer = m_svcDDCServer.Download(m_sServerPath, ref iSize);
                                }

                                // An empty name means the server could not provide the file. The
                                // box is skipped when HideFileNotFoundDDCMessage is set, but the
                                // cleanup and the false return happen either way.
                                if (string.IsNullOrEmpty(sFileOnServer))
                                {
                                    string sDownloadErrorMsg = m_ResReader.GetString("serverfilenotfound");
                                    clsDDCTrace.Trace("Download", "Download Error", "Server cannot access file or the file does not exist");

                                    if (!HideFileNotFoundDDCMessage)
                                    {
                                        MessageBox.Show(ActiveWindow.Active, sDownloadErrorMsg, "JOIN File Control", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    }
                                    if (m_svcDDCServer != null)
                                    {
                                        m_svcDDCServer.Dispose();
                                        m_svcDDCServer = null;
                                    }
                                    if (m_bShowInterface)
                                    {
                                        frmProg.FadeOut();
                                    }
                                    return false;
                                }
                            }
                            catch (Exception sexc)
                            {
                                // Any exception from preparing the file shows its message,
                                // whatever HideFileNotFoundDDCMessage says.
                                clsDDCTrace.Trace("Download", "Error Occured when server prepared file for downloading", m_sServerPath + "\t" + sexc.Message);
                                MessageBox.Show(ActiveWindow.Active, "Error Occurred: " + sexc.Message, "JOIN File Control", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                if (m_svcDDCServer != null)
                                {
                                    m_svcDDCServer.Dispose();
                                    m_svcDDCServer = null;
                                }
                                if (m_bShowInterface)
                                {
                                    frmProg.FadeOut();
                                }
                                return false;
                            }
                            // A literal percent sign in the name becomes %25, so the URL keeps it
                            // as a character rather than starting an escape; other characters pass
                            // unchanged.
                            sFileOnServer = sFileOnServer.Replace("%", "%25");

                            clsDDCTrace.Trace("Download", "File Size", iSize.ToString());

                            // Only service.asmx is replaced here, so the download folder sits
                            // beside the service: .../ddcserver/service.asmx becomes
                            // .../ddcserver/download/ followed by the file name. Only the base
                            // part is lowercased, not the appended name.
                            downloadURL = m_sServerUrl.ToLower().Replace(@"service.asmx", @"download/");
                            downloadURL += sFileOnServer;
                            clsDDCTrace.Trace("Download", "Starting Download", "URL = " + downloadURL + " Target = " + sTempTargetPath);

                            datadown = webdownload.OpenRead(downloadURL);
                        }


                        // Append mode keeps any bytes already in the temporary file in front of
                        // the downloaded ones.
                        System.IO.BinaryReader reader = new System.IO.BinaryReader(datadown);
                        System.IO.FileStream stream = new System.IO.FileStream(sTempTargetPath, System.IO.FileMode.Append);
                        clsDDCTrace.Trace("Download", "Download Stream established");

                        long iTotalread = 0;
                        int iLastPercentage = -1;
                        // This start time is not updated inside the loop, so the speed shown is
                        // the average since the download began.
                        long iLastTicksProcessed = System.DateTime.Now.Ticks;

                        // Runs until iSize bytes are counted. With iSize zero nothing is read, and
                        // the temporary file passes the completeness check below.
                        while (iTotalread < iSize)
                        {
                            int iTmpBlock = iBlockSize;
                            // The last block is cut to what remains, so iTotalread ends exactly at
                            // iSize. For 1,000,000 bytes in 262,144-byte blocks, the reads are
                            // 262,144 three times and then 213,568.
                            if ((iSize - iTotalread) < iBlockSize)
                            {
                                iTmpBlock = Convert.ToInt32(iSize - iTotalread);
                            }

                            try
                            {
                                byte[] btemp = reader.ReadBytes(iTmpBlock);

                                // The thread pauses for one millisecond after each block is read.
                                Thread.Sleep(1);
                                // The write length is the requested block size, not btemp.Length.
                                // ReadBytes returns fewer bytes only at end of stream, and the
                                // write then throws, which ends the loop.
                                stream.Write(btemp, 0, iTmpBlock);
                                iTotalread += Convert.ToInt64(iTmpBlock);

                                if (m_bShowInterface)
                                {
                                    // The product is 64-bit and the division truncates, and the
                                    // window is updated only when the whole percentage changes. In
                                    // the example above the steps are 26, 52, 78 and 100.
                                    int iPercentage = System.Convert.ToInt32(((long)100 * iTotalread) / iSize);
                                    if (!iLastPercentage.Equals(iPercentage))
                                    {
                                        iLastPercentage = iPercentage;

                                        long iTicksProcessed = System.DateTime.Now.Ticks;
                                        try
                                        {
                                            // The tick difference is divided as a long before it
                                            // becomes decimal, so the time counts whole seconds
                                            // (10,000,000 ticks each), and in the first second no
                                            // speed is set. After 3,145,728 bytes in 2 seconds,
                                            // the speed is 3072 / 2 = 1536 KB per second.
                                            decimal tempTime = (iTicksProcessed - iLastTicksProcessed) / 10000000;

                                            if (tempTime > 0)
                                            {
                                                decimal tempSpeed = (iTotalread / 1024) / tempTime;
                                                frmProg.SetSpeed(tempSpeed);
                                            }
                                        }
                                        catch
                                        {
                                        }

                                        frmProg.SetProgress(iPercentage);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                // A read or write error ends the loop early; the size check after
                                // the streams close then catches the shortfall.
                                clsDDCTrace.LogError("Download", ex);
                                break;
                            }
                        }

                        clsDDCTrace.Trace("Download", "Finished Downloading", "Bytes downloaded = " + iTotalread.ToString());

                        stream.Flush();
                        stream.Close();
                        datadown.Close();

                        // An incomplete file is not unpacked: without it the download fails below.
                        if (iTotalread < iSize)
                        {
                            System.IO.File.Delete(sTempTargetPath);
                        }

                        // Only a non-streaming download with a DDCCommand tells the service it has
                        // finished, passing the full download URL.
                        if ((DDCCommand != null && DDCCommand.ServerSupportsStreaming == false))
                        {
                            m_svcDDCServer.DownloadHasFinished(downloadURL);
                        }

                        if (m_DDCCommand != null)
                        {
                            // DisableCompression becomes true when the downloaded file fails
                            // IsValidDzFile. Later, on streaming servers, this selects a plain
                            // move instead of an extraction, and for non-streaming uploads it
                            // selects the framed copy in CompressFile.
                            m_DDCCommand.DisableCompression = Dorneno.DornenoSec.IsValidDzFile(sTempTargetPath) == false;

                            clsDDCTrace.Trace("Download", "DisableCompression = " + m_DDCCommand.DisableCompression.ToString());
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any failure during the transfer is only logged; whether the temporary
                        // file still exists then decides what follows.
                        clsDDCTrace.LogError("Download", ex);
                    }

                    if (m_bShowInterface)
                    {
                        frmProg.SetProgress(GetStatusText("unpacking"), 100);
                    }

                    // A temporary file deleted by the size check skips unpacking and reaches the
                    // failure exit.
                    bool bFileExist = System.IO.File.Exists(sTempTargetPath);

                    if (bFileExist)
                    {
                        clsDDCTrace.Trace("Download", "Start Unpacking");

                        // create directory if not exist
                        if (!System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(m_sClientPath)))
                        {
                            // A failure here is only logged, and unpacking into the folder is
                            // still attempted.
                            try
                            {
                                clsDDCTrace.Trace("Download", "Try to create directory", System.IO.Path.GetDirectoryName(m_sClientPath));
                                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(m_sClientPath));
                                clsDDCTrace.Trace("Download", "Directory created", System.IO.Path.GetDirectoryName(m_sClientPath));
                            }
                            catch (Exception ex)
                            {
                                clsDDCTrace.LogError("Download.CreateDir", ex);
                            }
                        }

                        bool bDeleteFile = true;

                        try
                        {
                            //				if file already exist and track flag set, delete existing file
                            if (System.IO.File.Exists(m_sClientPath))
                            {
                                // For an existing local file, the version check decides. A false
                                // result keeps the local copy, and the download then ends as
                                // failed without touching ClientPath. If clearing attributes or
                                // deleting throws, bDeleteFile stays true and unpacking is still
                                // tried.
                                bDeleteFile = CompareClientAndServerVersion();

                                if (bDeleteFile)
                                {
                                    clsDDCTrace.Trace("Download", "Try to delete existing file", m_sClientPath);
                                    // Attributes are cleared first because File.Delete throws on a
                                    // read-only file, such as one left by an earlier read-only
                                    // download.
                                    System.IO.File.SetAttributes(m_sClientPath, System.IO.FileAttributes.Normal);

                                    System.IO.File.Delete(m_sClientPath);

                                    clsDDCTrace.Trace("Download", "File deleted", m_sClientPath);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            clsDDCTrace.LogError("Download.DeleteExistingFile", ex);
                        }

                        if (bDeleteFile)
                        {
                            try
                            {
                                clsDDCTrace.Trace("Download", "Unpacking");
                                // Only a streaming server with DisableCompression set gets the
                                // bytes moved unchanged; every other case extracts the temporary
                                // file into ClientPath.
                                if ((DDCCommand != null && DDCCommand.ServerSupportsStreaming && DDCCommand.DisableCompression))
                                {
                                    // The move removes the temporary file; the delete further down
                                    // runs only for non-streaming downloads.
                                    System.IO.File.Move(sTempTargetPath, m_sClientPath);
                                }
                                else
                                {
                                    Dorneno.DornenoSec.ExtractFile(sTempTargetPath, m_sClientPath);
                                }

                                if (System.IO.File.Exists(m_sClientPath))
                                {
                                    // On a non-streaming server, a view download is extracted a
                                    // second time onto itself, with ClientPath as both source and
                                    // target.
                                    if ((DDCCommand != null && DDCCommand.ServerSupportsStreaming == false && m_DDCCmdType == clsDDCCommand.DDCCommandType.TYPE_VIEW))
                                    {
                                        //extract from acm
                                        Dorneno.DornenoSec.ExtractFile(m_sClientPath, m_sClientPath);
                                    }


                                    clsDDCTrace.Trace("Download", "Unpacking done");

                                    // modify the timestamp

                                    if (m_DDCCommand != null && m_DDCCommand.CommandType == clsDDCCommand.DDCCommandType.TYPE_EDIT)
                                    {
                                        // For edits, the local file gets the server's modification
                                        // time. The UTC string is preferred and converted to local
                                        // time; otherwise the server's local string is used as it
                                        // is.
                                        DateTime serverTime;
                                        if (m_DDCCommand.ServerTimeUTC.Length > 0)
                                        {
                                            serverTime = AdjustUTCTime_VBToDotNet(GenerateServerFileTime(m_DDCCommand.ServerTimeUTC)).ToLocalTime();
                                        }
                                        else
                                            serverTime = GenerateServerFileTime(m_DDCCommand.ServerTime);

                                        // FileIsLocked tests by renaming the file and back, and a
                                        // locked file keeps the time from extraction.
                                        // AdjustTime_DotNetToWin32 shifts the time by the
                                        // daylight-saving difference between the file's date and
                                        // now.
                                        if (FileIsLocked(m_sClientPath) == false)
                                            System.IO.File.SetLastWriteTime(m_sClientPath, AdjustTime_DotNetToWin32(serverTime));
                                    }

                                    if (bMakeReadOnly)
                                    {
                                        clsDDCTrace.Trace("Download", "Make file readonly", m_sClientPath);

                                        // ReadOnly becomes the only attribute, and any other
                                        // attributes on the file are replaced.
                                        System.IO.File.SetAttributes(m_sClientPath, System.IO.FileAttributes.ReadOnly);
                                    }

                                    if (m_svcDDCServer != null)
                                    {
                                        m_svcDDCServer.Dispose();
                                        m_svcDDCServer = null;
                                    }
                                    if (m_bShowInterface)
                                    {
                                        frmProg.FadeOut();
                                    }

                                    clsDDCTrace.Trace("Download", "Download succeeded");

                                    // remove the original file from temp
                                    try
                                    {
                                        // Without a DDCCommand this test fails, so the temporary
                                        // file is kept.
                                        if (DDCCommand != null && DDCCommand.ServerSupportsStreaming == false)
                                        {
                                            System.IO.File.Delete(sTempTargetPath);
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        clsDDCTrace.LogError("Download", ex);
                                    }

                                    if (m_svcDDCServer != null)
                                    {
                                        m_svcDDCServer.Dispose();
                                        m_svcDDCServer = null;
                                    }
                                    if (m_bShowInterface)
                                    {
                                        frmProg.FadeOut();
                                    }

                                    return true;

                                }

                            }
                            catch (Exception ex)
                            {
                                clsDDCTrace.LogError("Download", ex);
                                if (m_bShowInterface)
                                {
                                    frmProg.FadeOut();
                                }
                            }
                        }

                    }
                }
                else
                {
                    clsDDCTrace.Trace("Download", "Security Issue");
                }

                // The shared failure exit for a failed connection, a missing temporary file, a
                // local copy the user kept, and unpacking errors.
                clsDDCTrace.Trace("Download", "Download failed");
                if (m_svcDDCServer != null)
                {
                    m_svcDDCServer.Dispose();
                    m_svcDDCServer = null;
                }
                if (m_bShowInterface)
                {
                    frmProg.FadeOut();
                }

                return false;
            }
            else
            {
                clsDDCTrace.Trace("Download", "Download failed", "Source path, target path or server url is empty");

                if (m_bShowInterface && frmProg != null)
                {
                    frmProg.FadeOut();
                }

            }
            return false;
        }

        /// <summary>
        /// A file counts as locked when renaming it to name.tmp throws. A rename that succeeds is
        /// moved back and reports not locked, and so does a rename after which name.tmp is missing.
        /// An existing name.tmp makes the first move throw, so that case also reports locked.
        /// </summary>
        private static bool FileIsLocked(string sFile)
        {
            bool
                    bLocked = false;

            string sTempFile = sFile + ".tmp";

            try
            {
                //eventhough the rename succeeds in a locked circumstance
                //the renamed document is no longer locked
                System.IO.File.Move(sFile, sTempFile);
                if (System.IO.File.Exists(sTempFile))
                {
                    System.IO.File.Move(sTempFile, sFile);
                    bLocked = false;
                }
            }
            catch
            {
                bLocked = true;
            }

            return bLocked;
        }

        /// <summary>
        /// versionpath is added only for a non-empty backup path, which Upload passes. An index
        /// error from Ids, or a header error, stops the additions there and is written only to the
        /// debug trace, so the request goes out with the headers added so far.
        /// </summary>
        private void AddDDCCommandInfoInRequestHeader(System.Net.WebClient wbDownload, string sVersionFile = null)
        {
            if (DDCCommand != null)
            {
                try
                {
                    wbDownload.Headers.Add("id1", DDCCommand.Ids[0]);
                    wbDownload.Headers.Add("id2", DDCCommand.Ids[1]);
                    wbDownload.Headers.Add("id3", DDCCommand.Ids[2]);
                    wbDownload.Headers.Add("id4", DDCCommand.Ids[3]);
                    wbDownload.Headers.Add("path", m_sServerPath);

                    if (!string.IsNullOrEmpty(sVersionFile))
                    {
                        wbDownload.Headers.Add("versionpath", sVersionFile);
                    }
                    wbDownload.Headers.Add("username", DDCCommand.UserName);
                    wbDownload.Headers.Add("item", DDCCommand.ItemKey);
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(ex);
                }
            }

        }

        /// <summary>
        /// Returns the time plus the UTC offset at that time, minus the offset now; the result
        /// differs from the input only when the two moments fall on opposite sides of a
        /// daylight-saving change. In a zone at UTC+1 in winter and UTC+2 in summer, a winter time
        /// converted in summer moves back one hour. A UTC-kind input has a zero first offset.
        /// </summary>
        private static DateTime  AdjustTime_DotNetToWin32(DateTime time)
        {

            //adjust UTC
            TimeSpan UTCOffset = time.Subtract(time.ToUniversalTime());

            TimeSpan DSTOffset;
            DateTime now = System.DateTime.Now;

            //adjust DST

            DSTOffset = now.Subtract(DateTime.Now.ToUniversalTime());


            //adjust file time to server/dotnet time zone
            now = time.Add(UTCOffset);

            // adjust file time to local machine time zone
            return now.Subtract(DSTOffset);

        }


        /// <summary>
        /// The reverse shift: it adds the offset now and subtracts the offset at the given time. In
        /// the same zone, a winter file time read in summer moves forward one hour, undoing
        /// AdjustTime_DotNetToWin32 for that pair of moments.
        /// </summary>
        private static DateTime AdjustTime_Win32ToDotNet(DateTime time)
        {
            //adjust UTC
            TimeSpan UTCOffset = time.Subtract(time.ToUniversalTime());

            TimeSpan DSTOffset;
            DateTime now = System.DateTime.Now;

            //adjust DST

            DSTOffset = now.Subtract(DateTime.Now.ToUniversalTime());


            //adjust file time to local machine time zone
            now = time.Add(DSTOffset);

            // adjust file time to server/dotnet time zone
            return now.Subtract(UTCOffset);


        }

        /// <summary>
        /// Callers apply ToLocalTime afterwards. A time parsed by GenerateServerFileTime has
        /// unspecified kind, which ToLocalTime treats as UTC, so that step adds the local offset.
        /// </summary>
        private static System.DateTime AdjustUTCTime_VBToDotNet(DateTime tVBUTC)
        {
            return AdjustTime_Win32ToDotNet(tVBUTC);
        }

        /// <summary>
        /// Acts only when ClientPath ends in .msg, compared without regard to case. It tries to
        /// delete the local file; if the command's LocalPath still exists afterwards, ClientPath
        /// and LocalPath both move to a free name. A null DDCCommand throws at the LocalPath check
        /// after the delete attempt, and that goes to the debug trace.
        /// </summary>
        private void CorrectMsgFileName()
        {
            try
            {
                string sExt = System.IO.Path.GetExtension(m_sClientPath);
                if ((string.Compare(sExt, ".MSG", true) == 0))
                {
                    try
                    {
                        // A failed delete, such as on a read-only file, is ignored; the existence
                        // check below then leads to another name.
                        System.IO.File.Delete(m_sClientPath);
                    }
                    catch
                    {
                    }

                    if (System.IO.File.Exists(m_DDCCommand.LocalPath))
                    {
                        m_sClientPath = CreateUniqueFileName(System.IO.Path.GetDirectoryName(m_sClientPath),
                            System.IO.Path.GetFileName(m_sClientPath));

                        m_DDCCommand.LocalPath = m_sClientPath;
                    }
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }


        }
        /// <summary>
        /// Returns the combined path when it is free. Otherwise it tries the name with _1, _2 and
        /// so on before the extension until one is unused: with report.msg and report_1.msg
        /// present, the result is report_2.msg. Instance 0 repeats the original name, which the
        /// first loop test finds taken. On an exception, the original combined path comes back.
        /// </summary>
        private string CreateUniqueFileName(string sDirectory, string sFileName)
        {
            string sPath = System.IO.Path.Combine(sDirectory, sFileName);

            try
            {
                if (System.IO.File.Exists(System.IO.Path.Combine(sDirectory, sFileName)))
                {
                    string sExt = System.IO.Path.GetExtension(sFileName);
                    string sNoExt = System.IO.Path.GetFileNameWithoutExtension(sFileName);
                    int iInstance = 0;
                    string sFileTry = BuildFilePath(sDirectory, sNoExt, sExt, iInstance);

                    while (System.IO.File.Exists(sFileTry))
                    {
                        iInstance++;

                        sFileTry = BuildFilePath(sDirectory, sNoExt, sExt, iInstance);
                    }

                    sPath = sFileTry;
                }
                else
                {
                    sPath = System.IO.Path.Combine(sDirectory, sFileName);
                }


            }
            catch (Exception exc)
            {
                clsDDCTrace.Trace("CreateUniqueFileName", exc.Message);

            }

            return sPath;
        }

        /// <summary>
        /// Instance 0 gives the name plus extension, and any other gives name_instance plus
        /// extension; an empty extension adds nothing after the number.
        /// </summary>
        private string BuildFilePath(string sDir, string sFile, string sExt, int iInstance)
        {
            if (iInstance == 0)
            {
                return System.IO.Path.Combine(sDir, sFile + sExt);
            }
            else
            {
                return System.IO.Path.Combine(sDir, sFile + "_" + iInstance.ToString() + sExt);
            }
        }

        /// <summary>
        /// This returns true to overwrite the local file and false to keep it. The user is asked
        /// only for edits, not scans, and only when the local file is newer than the server time by
        /// more than the registry offset. Any exception keeps the local file.
        /// </summary>
        private bool CompareClientAndServerVersion()
        {
            // The method starts from true, so leaving it without a prompt overwrites the local
            // file.
            bool bRet = true;

            try
            {
                // A missing command and any non-edit command both overwrite.
                if (m_DDCCommand == null || m_DDCCommand.CommandType != clsDDCCommand.DDCCommandType.TYPE_EDIT)
                {
                    //only for edit
                    return true;
                }

                if (m_DDCCommand.IsScan)
                {
                    //no scan
                    return true;
                }

                // The local write time gets the same shift that the UTC server time gets below,
                // and then the two are compared.
                System.DateTime clientLastModTime = AdjustTime_Win32ToDotNet(System.IO.File.GetLastWriteTime(m_sClientPath));

                // default old date forces download (if version not supported)
                System.DateTime serverLastModTime = new DateTime(1980, 1, 1);

                try
                {
                    // The UTC string wins when both are present. GenerateServerFileTime returns
                    // its 1980 fallback instead of throwing, so an unreadable string makes the
                    // local copy look newer and leads to the prompt.
                    if (m_DDCCommand.ServerTimeUTC.Length > 0)
                    {
                        serverLastModTime = AdjustUTCTime_VBToDotNet(GenerateServerFileTime(m_DDCCommand.ServerTimeUTC)).ToLocalTime();
                    }
                    else if (m_DDCCommand.ServerTime.Length > 0)
                    {
                        serverLastModTime = GenerateServerFileTime(m_DDCCommand.ServerTime);
                    }

                }
                catch
                {
                    // Reached only if a conversion step throws. bRet is still true, so the local
                    // file is overwritten without asking.
                    clsDDCTrace.Trace("CompareClientAndServerVersion", "Check Server file time", "Server file time is invalid");
                    return bRet;
                }


                // Both times share a floor at the start of 1980, so two earlier stamps compare as
                // equal and no prompt follows.
                if (serverLastModTime.Year < 1980)
                {
                    serverLastModTime = new DateTime(1980, 1, 1);
                }

                if (clientLastModTime.Year < 1980)
                {
                    clientLastModTime = new DateTime(1980, 1, 1);
                }



                // Tolerance in seconds, 300 by default. With the local file at 10:20:00 and the
                // server time at 10:10:00, diff is 600 seconds, above 300, so the user is asked. A
                // local file two minutes newer is overwritten silently.
                int iTimeOffset = GetRegSetting("DDCVersionCompareOffset", 300);

                TimeSpan diff = clientLastModTime.Subtract(serverLastModTime);

                if (diff.TotalSeconds > iTimeOffset)
                {
                    clsDDCTrace.Trace("CompareClientAndServerVersion", "Compare client and server version of file", m_sClientPath);

                    string sFileName = System.IO.Path.GetFileName(m_DDCCommand.LocalPath);

                    // The day count is turned into hours below. A local file modified within that
                    // many days is copied to a backup before the prompt, so the backup exists
                    // whatever the answer.
                    int backupDeleteDays = clsDDCMonitor.GetBackupDeleteDays();

                    if (clientLastModTime.AddHours(backupDeleteDays * 24) > DateTime.Now)
                    {
                        string sBackupPathName = m_DDCCommand.LocalBackupPath;
                        // A command without a backup path gets one beside LocalPath: BACKUP, the
                        // current ticks, an underscore and the file name. That path is saved on
                        // the command, so later calls overwrite the same copy.
                        if (sBackupPathName.Length == 0)
                        {
                            sBackupPathName = "BACKUP" + DateTime.Now.Ticks.ToString() + "_" + sFileName;
                            sBackupPathName = m_DDCCommand.LocalPath.Replace(sFileName, sBackupPathName);

                            m_DDCCommand.LocalBackupPath = sBackupPathName;
                        }

                        // The copy is taken from the command's LocalPath rather than ClientPath,
                        // with overwrite on.
                        System.IO.File.Copy(m_DDCCommand.LocalPath, sBackupPathName, true);
                    }
                    System.IO.FileInfo f;


                    // -1 is shown when the server size cannot be read. On the service route, a
                    // reported size of zero also leaves -1.
                    long serverFileLength = -1;


                    if (TransferProtocol == clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap)
                    {
                        f = new System.IO.FileInfo(m_sServerPath);
                        // f.Length / 1024 is an integer division done before Math.Round, so sizes
                        // are cut to whole KB: 1,500 bytes shows as 1KB and 1,023 bytes as 0KB.
                        serverFileLength = (long)(Math.Round((double)(f.Length / 1024)));
                    }
                    else
                    {
                        // Every route except DDCNonSoap, WebDAV included, reads the size through a
                        // separate service connection. That connection is built from the command's
                        // server name and secure flag, not from this object's URL.
                        clsFileSystemOnServer fsServer = new clsFileSystemOnServer();
                        fsServer.UnlockCode = UnlockCode;
                        fsServer.SecureWebSite = m_DDCCommand.SecureWebsite;
                        fsServer.ServerName = m_DDCCommand.ServerName;

                        if (fsServer.FileExists(m_sServerPath))
                        {
                            int ifileSize = fsServer.FileSize(m_sServerPath);
                            if (ifileSize > 0)
                            {
                                serverFileLength = (long)(Math.Round((double)(ifileSize / 1024)));
                            }
                        }
                    }


                    f = new System.IO.FileInfo(m_sClientPath);
                    long clientFileLength = (long)(Math.Round((double)(f.Length / 1024)));

                    
                    // The placeholders %1 to %5 take the file name, server time, server size,
                    // local time and local size, in that order. A resource text that is empty
                    // skips the replacements.
                    string sPrompt = m_ResReader.GetString("clientandserverversionisdifferent");
                    clsDDCTrace.Trace("CompareClientAndServerVersion", "Version choise Prompt", sPrompt);

                    if (sPrompt.Length > 0)
                    {
                        sPrompt = sPrompt.Trim();
                        sPrompt = sPrompt.Replace("%1", sFileName);
                        sPrompt = sPrompt.Replace("%2", serverLastModTime.ToString("MM/dd/yyyy HH:mm:ss"));
                        sPrompt = sPrompt.Replace("%3", serverFileLength.ToString() + "KB");
                        sPrompt = sPrompt.Replace("%4", clientLastModTime.ToString("MM/dd/yyyy HH:mm:ss"));
                        sPrompt = sPrompt.Replace("%5", clientFileLength.ToString() + "KB");
                    }

                    // Yes keeps the local file by returning false, and No overwrites it.
                    if (MessageBox.Show(ActiveWindow.Active, sPrompt, "JOIN File Control",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        bRet = false;
                    }
                }

            }
            catch
            {
                // An exception here, including one from the backup copy, the size lookup or the
                // box, keeps the local file.
                bRet = false;
            }

            return bRet;
        }


        /// <summary>
        /// Parses six colon-separated integer fields, in the order year, month, day, hour, minute,
        /// second, into a DateTime of unspecified kind. Too few fields, a non-numeric field, a
        /// value beyond Int16 or an impossible date all leave the start-of-1980 fallback, which an
        /// empty string also returns.
        /// </summary>
        private DateTime GenerateServerFileTime(string sServerTime)
        {
            System.DateTime serverLastModTime;

            serverLastModTime = new DateTime(1980, 1, 1);
            try
            {
                if (sServerTime.Length > 0)
                {
                    int day, month, year, hour, minute, second;
                    string[] adTemp = sServerTime.Split(':');
                    year = Convert.ToInt16(adTemp[0]);
                    month = Convert.ToInt16(adTemp[1]);
                    day = Convert.ToInt16(adTemp[2]);
                    hour = Convert.ToInt16(adTemp[3]);
                    minute = Convert.ToInt16(adTemp[4]);
                    second = Convert.ToInt16(adTemp[5]);
                    serverLastModTime = new DateTime(year, month, day, hour, minute, second);
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }

            return serverLastModTime;
        }

        /// <summary>
        /// On the copy route, ServerPath is a file path reachable from this machine. The current
        /// version is copied straight to ClientPath; an old version is copied to a temporary file
        /// and extracted from there. No service connection, progress window or timestamp step takes
        /// part.
        /// </summary>
        private bool NonSOAPDownload(bool bMakeReadOnly, bool bIsOldVersion)
        {
            clsDDCTrace.Trace("NonSOAPDownload", "Before Copying");

            Initialize();

            if (m_sServerPath.Length > 0 && m_sClientPath.Length > 0)
            {
                // create directory if not exist
                if (!System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(m_sClientPath)))
                {
                    try
                    {
                        clsDDCTrace.Trace("NonSOAPDownload", "Try to create directory", System.IO.Path.GetDirectoryName(m_sClientPath));
                        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(m_sClientPath));
                        clsDDCTrace.Trace("NonSOAPDownload", "Directory created", System.IO.Path.GetDirectoryName(m_sClientPath));
                    }
                    catch (Exception ex)
                    {
                        clsDDCTrace.LogError("NonSOAPDownload (Failed to Create Directory in Temp Folder)", ex);
                    }
                }

                // delete client file if exists    
                try
                {
                    if (System.IO.File.Exists(m_sClientPath))
                    {
                        // When the user keeps the local file, it is not deleted. The
                        // current-version copy below does not overwrite, so it then throws and the
                        // method returns false.
                        if (CompareClientAndServerVersion())
                        {
                            clsDDCTrace.Trace("NonSOAPDownload", "Try to delete existing file", m_sClientPath);
                            System.IO.File.SetAttributes(m_sClientPath, System.IO.FileAttributes.Normal);
                            System.IO.File.Delete(m_sClientPath);
                            clsDDCTrace.Trace("NonSOAPDownload", "File deleted", m_sClientPath);
                        }

                    }
                }
                catch (Exception ex)
                {
                    clsDDCTrace.LogError("NonSOAPDownload (Failed to Delete Previous Existing File", ex);
                }

                try
                {
                    bool bCanCopy = true;

                    // test if file exists
                    if (System.IO.File.Exists(m_sServerPath))
                    {
                        System.IO.FileInfo fi = new System.IO.FileInfo(m_sServerPath);
                        // A zero-length server file counts as missing and leads to the
                        // file-not-found box.
                        if (fi.Length == 0) { bCanCopy = false; }

                        if (bCanCopy)
                        {
                            string sDestination = m_sClientPath;
                            if (bIsOldVersion)
                            {
                                sDestination = Global.GetTempFileName();
                            }

                            try
                            {
                                // for update file will be overwritten
                                // this makes files updatable + security classification copies file AND sets securitylabel at the same time
                                // careful overwrite = true causes sharing violations when used for new docs so must use different approaches
                                if (bIsOldVersion)
                                {
                                    System.IO.File.Copy(m_sServerPath, sDestination, true);
                                }
                                else
                                {
                                    System.IO.File.Copy(m_sServerPath, sDestination);
                                }
                            }
                            catch (Exception ex)
                            {
                                clsDDCTrace.LogError("NonSOAPDownload (Failed to Copy File from Server - DotRoot Folder", ex);
                                return false;
                            }

                            if (bIsOldVersion)
                            {
                                clsDDCTrace.Trace("NonSOAPDownload", "Unpacking");

                                // Extraction writes ClientPath from the copied temporary file; a
                                // false result returns without deleting that temporary copy.
                                if (Dorneno.DornenoSec.ExtractFile(sDestination, m_sClientPath) == false)
                                {
                                    clsDDCTrace.Trace("NonSOAPDownload", "Unpacking Failed", m_sClientPath);
                                    return false;
                                }

                                clsDDCTrace.Trace("NonSOAPDownload", "Unpacking done");

                                // delete file on shared drive
                                try
                                {
                                    System.IO.File.Delete(sDestination);
                                }
                                catch (Exception ex)
                                {
                                    clsDDCTrace.LogError("NonSOAPDownload", ex);
                                }
                            }

                            if (bMakeReadOnly)
                            {
                                clsDDCTrace.Trace("NonSOAPDownload", "Make file readonly", m_sClientPath);

                                System.IO.File.SetAttributes(m_sClientPath, System.IO.FileAttributes.ReadOnly);
                            }

                            clsDDCTrace.Trace("NonSOAPDownload", "NonSOAPDownload succeeded");

                            return true;
                        }
                    }
                    else
                    {
                        bCanCopy = false;
                    }

                    if (!bCanCopy)
                    {
                        string sDownloadErrorMsg = m_ResReader.GetString("filenotfound");
                        clsDDCTrace.Trace("NonSOAPDownload", "Download Error", sDownloadErrorMsg);

                        MessageBox.Show(ActiveWindow.Active, sDownloadErrorMsg, "JOIN File Control", MessageBoxButtons.OK, MessageBoxIcon.Error);

                        return false;
                    }
                }
                catch (Exception ex)
                {
                    // Errors outside the copy call, such as reading the server file's length or an
                    // extraction that throws, are logged without a message box, and the method
                    // returns false.
                    clsDDCTrace.Trace("NonSOAPDownload (File Access Error)", "Cannot Access File on Remote Machine");
                    clsDDCTrace.LogError("NonSOAPDownload (File Access Error)", ex);
                }

            }
            else
            {
                clsDDCTrace.Trace("NonSOAPDownload", "NonSOAPDownload failed", "Source path or target path is empty");
            }

            return false;
        }



        /// <summary>
        /// On the WebDAV route, ServerPath is an HTTP URL fetched with GET under the caller's
        /// Windows credentials, after a PROPFIND check of the WebDAV base URL. Unlike the other
        /// routes, this one deletes an existing local file without the version check. Old versions
        /// pass through a temporary file and an extraction, as on the copy route.
        /// </summary>
        private bool WebDAVDownload(bool bMakeReadOnly, bool bIsOldVersion)
        {
            clsDDCTrace.Trace("WebDAVDownload", "Before Copying");

            Initialize();

            if (m_sServerPath.Length > 0 && m_sClientPath.Length > 0)
            {
                int iBlockSize = GetRegSetting("DDCBlockSize", DEFAULT_BLOCK_SIZE);

                // create directory if not exist
                if (!System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(m_sClientPath)))
                {
                    try
                    {
                        clsDDCTrace.Trace("WebDAVDownload", "Try to create directory", System.IO.Path.GetDirectoryName(m_sClientPath));
                        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(m_sClientPath));
                        clsDDCTrace.Trace("WebDAVDownload", "Directory created", System.IO.Path.GetDirectoryName(m_sClientPath));
                    }
                    catch (Exception ex)
                    {
                        clsDDCTrace.LogError("WebDAVDownload (Failed to Create Directory in Temp Folder)", ex);
                    }
                }

                // delete client file if exists    
                try
                {
                    if (System.IO.File.Exists(m_sClientPath))
                    {
                        clsDDCTrace.Trace("WebDAVDownload", "Try to delete existing file", m_sClientPath);
                        System.IO.File.SetAttributes(m_sClientPath, System.IO.FileAttributes.Normal);
                        System.IO.File.Delete(m_sClientPath);
                        clsDDCTrace.Trace("WebDAVDownload", "File deleted", m_sClientPath);
                    }
                }
                catch (Exception ex)
                {
                    clsDDCTrace.LogError("WebDAVDownload (Failed to Delete Previous Existing File", ex);
                }

                bool bCanCopy = true;

                // test if file exists (or can be accessed)
                if (WebDAVServerExists())
                {
                    string sDestination = m_sClientPath;
                    if (bIsOldVersion)
                    {
                        sDestination = Global.GetTempFileName();
                    }

                    try
                    {
                        // UrlPathEncode escapes spaces and non-ASCII characters in the path and
                        // keeps the scheme and host, so a server path with spaces still forms a
                        // valid Uri.
                        System.Uri OldFileUri = new Uri(System.Web.HttpUtility.UrlPathEncode(m_sServerPath));
                        HttpWebRequest oldDocRequest = System.Net.WebRequest.Create(OldFileUri) as HttpWebRequest;
                        oldDocRequest.Method = "GET";
                        oldDocRequest.Credentials = System.Net.CredentialCache.DefaultCredentials;
                        try
                        {
                            HttpWebResponse oldDocResponse = oldDocRequest.GetResponse() as System.Net.HttpWebResponse;
                            Stream oldDocStream = oldDocResponse.GetResponseStream();
                            FileStream newStream = new FileStream(sDestination, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None);
                            try
                            {
                                int bytes;
                                byte[] bytesRead = new byte[iBlockSize];

                                // Reads until the response returns zero bytes, so the size need
                                // not be known in advance; each write uses the count actually
                                // read.
                                while ((bytes = oldDocStream.Read(bytesRead, 0, bytesRead.Length)) > 0)
                                {
                                    newStream.Write(bytesRead, 0, bytes);
                                }

                                newStream.Close();
                                oldDocResponse.Close();
                            }
                            catch (Exception ex)
                            {
                                clsDDCTrace.LogError("WebDAVDownload (Failed to write file", ex);
                                try
                                {
                                    newStream.Close();
                                }
                                catch
                                {
                                }

                                // After a write error the partial file stays on disk and false is
                                // returned.
                                return false;
                            }
                        }
                        catch (Exception ex)
                        {
                            clsDDCTrace.LogError("WebDAVDownload (Unable to get file from server", ex);
                            return false;
                        }
                    }
                    catch (Exception ex)
                    {
                        clsDDCTrace.LogError("WebDAVDownload (Unable to get file from server", ex);
                        return false;
                    }

                    if (bIsOldVersion)
                    {
                        clsDDCTrace.Trace("WebDAVDownload", "Unpacking");

                        if (Dorneno.DornenoSec.ExtractFile(sDestination, m_sClientPath) == false)
                        {
                            clsDDCTrace.Trace("WebDAVDownload", "Unpacking Failed", m_sClientPath);
                            return false;
                        }

                        clsDDCTrace.Trace("WebDAVDownload", "Unpacking done");


                        // delete file on shared drive
                        try
                        {
                            System.IO.File.Delete(sDestination);
                        }
                        catch (Exception ex)
                        {
                            clsDDCTrace.LogError("WebDAVDownload", ex);
                        }
                    }

                    if (bMakeReadOnly)
                    {
                        clsDDCTrace.Trace("WebDAVDownload", "Make file readonly", m_sClientPath);

                        System.IO.File.SetAttributes(m_sClientPath, System.IO.FileAttributes.ReadOnly);
                    }

                    clsDDCTrace.Trace("WebDAVDownload", "WebDAVDownload succeeded");

                    return true;
                }
                else
                {
                    bCanCopy = false;
                }

                if (!bCanCopy)
                {
                    string sDownloadErrorMsg = m_ResReader.GetString("filenotfound");
                    clsDDCTrace.Trace("WebDAVDownload", "Download Error", sDownloadErrorMsg);

                    MessageBox.Show(ActiveWindow.Active, sDownloadErrorMsg, "JOIN File Control", MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return false;
                }
            }
            else
            {
                clsDDCTrace.Trace("WebDAVDownload", "WebDAVDownload failed", "Source path or target path is empty");
            }

            return false;
        }


        /// <summary>
        /// The current file is PUT uncompressed to the server path. If that succeeds and a backup
        /// path is given, a compressed copy is PUT there too, and the result then depends on that
        /// second upload.
        /// </summary>
        private bool WebDAVUpload(string sBackupVersion)
        {
            bool bRet = false;

            clsDDCTrace.Trace("WebDAVUpload", "Before Uploading");

            Initialize();
            if (m_sServerPath.Length > 0 && m_sClientPath.Length > 0)
            {

                bRet = WebDAVUploadFile(m_sServerPath, m_sClientPath);
                // The backup goes up only after the main PUT succeeds.
                if (bRet && sBackupVersion.Length > 0)
                {
                    bRet = false;
                    string sTmpFile = Global.TempPath;
                    // Putting the current tick count in front gives each packing its own name in
                    // the shared temp folder.
                    sTmpFile = System.IO.Path.Combine(sTmpFile, DateTime.Now.Ticks.ToString() + System.IO.Path.GetFileName(m_sClientPath));

                    clsDDCTrace.Trace("Upload", "Packing", "From " + m_sClientPath + " to " + sTmpFile);

                    // What lands in sTmpFile depends on DDCCommand: a plain copy for streaming
                    // servers, framed raw bytes when DisableCompression is set, and the packed
                    // form otherwise.
                    if (CompressFile(m_sClientPath, sTmpFile))
                    {

                        try
                        {

                            bRet = WebDAVUploadFile(sBackupVersion, sTmpFile);

                        }
                        catch (Exception ex)
                        {
                            clsDDCTrace.LogError("WebDAVUpload (File Access Error)", ex);
                            return false;
                        }

                        // remove temporary file
                        try
                        {
                            System.IO.File.Delete(sTmpFile);
                        }
                        catch (Exception ex)
                        {
                            clsDDCTrace.LogError("WebDAVUpload (Can't Delete Temperory File)", ex);
                        }
                    }
                    else
                    {
                        clsDDCTrace.Trace("WebDAVUpload (Can't Compress Older Version File)", "Packing Failed", m_sClientPath);
                        return false;
                    }
                }

                clsDDCTrace.Trace("WebDAVUpload", "Uploading done");
                return bRet;
            }
            else
            {
                clsDDCTrace.Trace("WebDAVUpload", "Upload failed", "Source path or target path is empty");
            }

            return false;
        }


        /// <summary>
        /// The copy-route upload copies ClientPath over ServerPath and, if a backup path is given,
        /// puts a packed copy there too, creating its folder when missing. A failed main copy
        /// returns false at once, before any backup work.
        /// </summary>
        public bool NonSOAPUpload(string sBackupVersion)
        {
            clsDDCTrace.Trace("NonSOAPUpload", "Before Uploading");

            Initialize();
            if (m_sServerPath.Length > 0 && m_sClientPath.Length > 0)
            {
                bool bRet = false;

                try
                {
                    // for update file will be overwritten
                    // this makes files updatable + security classification copies file AND sets securitylabel at the same time
                    // careful overwrite = true causes sharing violations when used for new docs so must use different approaches
                    System.IO.File.Copy(m_sClientPath, m_sServerPath, true);
                    bRet = true;
                }
                catch (Exception ex)
                {
                    clsDDCTrace.Trace("NonSOAPUpload (File Access Error)", "Can not copy file on Remote Host.");
                    clsDDCTrace.LogError("NonSOAPUpload (File Access Error)", ex);

                    return false;
                }

                // With a backup path, bRet is reset, so the result depends only on the backup
                // copy.
                if (sBackupVersion.Length > 0)
                {
                    bRet = false;
                    string sTmpFile = Global.TempPath;
                    sTmpFile = System.IO.Path.Combine(sTmpFile, DateTime.Now.Ticks.ToString() + System.IO.Path.GetFileName(m_sClientPath));

                    clsDDCTrace.Trace("Upload", "Packing", "From " + m_sClientPath + " to " + sTmpFile);

                    if (CompressFile(m_sClientPath, sTmpFile))
                    {
                        // copy extracted file from DDC to DMS document archive , 
                        // create directory if not exist
                        string sDirectory = System.IO.Path.GetDirectoryName(sBackupVersion);
                        // A failed folder creation is only logged; the copy below then throws
                        // DirectoryNotFoundException and the method returns false.
                        if (!System.IO.Directory.Exists(sDirectory))
                        {
                            try
                            {
                                System.IO.Directory.CreateDirectory(sDirectory);
                            }
                            catch (Exception ex)
                            {
                                clsDDCTrace.Trace("NonSOAPUpload (Failed to Create Directory on Server in -DocRoot Folder)", "Can not create Directory on Remote Host.");
                                clsDDCTrace.LogError("NonSOAPUpload (Failed to Create Directory on Server in -DocRoot Folder)", ex);
                            }
                        }

                        try
                        {
                            System.IO.File.Copy(sTmpFile, sBackupVersion, true);
                            bRet = true;
                        }
                        catch (Exception ex)
                        {
                            clsDDCTrace.LogError("NonSOAPUpload (File Access Error)", ex);
                            return false;
                        }

                        // remove temporary file
                        try
                        {
                            System.IO.File.Delete(sTmpFile);
                        }
                        catch (Exception ex)
                        {
                            clsDDCTrace.LogError("NonSOAPUpload (Can't Delete Temperory File)", ex);
                        }
                    }
                    else
                    {
                        clsDDCTrace.Trace("NonSOAPUpload (Can't Compress Older Version File)", "Packing Failed", m_sClientPath);
                        return false;
                    }

                }

                clsDDCTrace.Trace("NonSOAPUpload", "Uploading done");
                return bRet;
            }
            else
            {
                clsDDCTrace.Trace("NonSOAPUpload", "Upload failed", "Source path or target path is empty");
            }

            return false;
        }

        /// <summary>
        /// Makes sTargetFile from sSourceFile in one of three forms, tested in this order: a plain
        /// copy for streaming servers, raw bytes behind an eight-byte header when
        /// DisableCompression is set, or the library's packed form. A missing source or any
        /// exception returns false.
        /// </summary>
        private bool CompressFile(string sSourceFile, string sTargetFile)
        {
            bool bRet = false;

            try
            {
                if (System.IO.File.Exists(sSourceFile))
                {
                    if (DDCCommand != null && DDCCommand.ServerSupportsStreaming)
                    {
                        System.IO.File.Copy(sSourceFile, sTargetFile, true);
                        return true;
                    }
                    else if (DDCCommand != null && DDCCommand.DisableCompression)
                    {
                        using (System.IO.FileStream source = new System.IO.FileStream(sSourceFile,
                            System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite))
                        {
                            using (System.IO.FileStream target = new System.IO.FileStream(sTargetFile,
                            System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None))
                            {
                                //acm begin
                                const int bufferSize = 8 * 1024 * 1024;
                                byte[] buffer = new byte[bufferSize];
                                int bytesRead = 0;
                                // The header is this buffer's length, 8,388,608, written twice as
                                // a four-byte integer, so eight bytes come before the data
                                // whatever the file size.
                                target.Write(BitConverter.GetBytes(buffer.Length), 0, 4);
                                target.Write(BitConverter.GetBytes(buffer.Length), 0, 4);
                                // The loop stops after the first read that does not fill the
                                // buffer. A 20 MiB file reads 8, 8 and then 4 MiB; a file of
                                // exactly 8 MiB needs a second read that returns zero and writes
                                // nothing.
                                do
                                {
                                    bytesRead = source.Read(buffer, 0, bufferSize);
                                    target.Write(buffer, 0, bytesRead); 
                                    target.Flush();

                                } while (bytesRead == bufferSize);
                                buffer = null;
                                //acm end
                            }

                            bRet = true;

                            clsDDCTrace.Trace("CompressFile", "File is copied without compression: SourceFile=" + sSourceFile + " TargetFile=" + sTargetFile);
                            return bRet;
                        }
                    }

                    // Reached for non-streaming servers without DisableCompression, and whenever
                    // DDCCommand is null.
                    bRet = Dorneno.DornenoSec.CompressFile(sSourceFile, sTargetFile);
                    clsDDCTrace.Trace("CompressFile", "Dorneno.DornenoSec.CompressFile(" + sSourceFile + ", " + sTargetFile + ")");
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }

            return bRet;
        }


        /// <summary>
        /// The empty item key makes the finishing step skip StopUploadEx and go straight from
        /// StopUploadEx2 to StopUpload.
        /// </summary>
        public bool Upload(string sBackupVersion)
        {
            return Upload(sBackupVersion, String.Empty);
        }

        /// <summary>
        /// Routes by protocol as Download does. The SOAP route packs ClientPath into a temporary
        /// file and sends it in blocks, either into one streaming POST or through StartUpload and
        /// per-block service calls, finishing the latter with FinalizeOldDDCUploadProcess. It
        /// returns true only when every packed byte went out; a failed connection, a packing
        /// failure or a null DDCCommand gives false.
        /// </summary>
        public bool Upload(string sBackupVersion, string sItemKey)
        {
            if (m_transferProtocol == clsDDCCommand.DDCFileTransferProtocol.DDCNonSoap)
            {
                return NonSOAPUpload(sBackupVersion);
            }
            else if (m_transferProtocol == clsDDCCommand.DDCFileTransferProtocol.DDCWebDAV)
            {
                return WebDAVUpload(sBackupVersion);
            }

            try
            {
                // Forcing this off skips every progress-window step in this method. It also stays
                // off for this object's later calls until ShowInterface is called again.
                m_bShowInterface = false;

                bool bRet = false;
                frmProgress frmProg = null;

                Initialize();

                clsDDCTrace.Trace("Upload", "Before Upload");

                if (m_sServerPath.Length > 0 && m_sClientPath.Length > 0 && m_sServerUrl.Length > 0)
                {
                    if (m_bShowInterface)
                    {
                        frmProg = new frmProgress();
                        frmProg.SetProgress(GetStatusText("packing"), 0);
                        frmProg.FadeIn();
                    }

                    TelreNor.svcDDCServer.Service svcDDCServer = InitServer(ref m_sServerUrl, UnlockCode);

                    // InitServer returns null after a failed connect; this call then throws, and
                    // the outer catch returns false.
                    if (svcDDCServer.TearDown(UnlockCode))
                    {
                        clsDDCTrace.Trace("Upload", "Server connection established");

                        int iBlockSize = GetRegSetting("DDCBlockSize", DEFAULT_BLOCK_SIZE);
                        // Only a DDCUploadBase64 value of exactly 1 switches to base64 blocks.
                        int iUpload64 = GetRegSetting("DDCUploadBase64", 0);
                        bool bUpload64 = (iUpload64 == 1);

                        long iSize = 0;

                        // create temp copy
                        string sTmpFile = Global.TempPath;
                        sTmpFile = System.IO.Path.Combine(sTmpFile, DateTime.Now.Ticks.ToString() + System.IO.Path.GetFileName(m_sClientPath));

                        clsDDCTrace.Trace("Upload", "Packing", "From " + m_sClientPath + " to " + sTmpFile);

                        if (CompressFile(m_sClientPath, sTmpFile))
                        {
                            clsDDCTrace.Trace("Upload", "Packing done");

                            // open the stream
                            System.IO.FileStream stream = new System.IO.FileStream(sTmpFile, System.IO.FileMode.Open,
                                System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite);

                            long iRead = 0;
                            // iSize is the packed size, not the size of ClientPath, so progress
                            // and the completeness test count packed bytes.
                            iSize = stream.Length;
                            clsDDCTrace.Trace("Upload", "Local stream opened", "File Size = " + iSize.ToString());

                            // get the stream name
                            ExtendedWebClient httpWebClient = null;
                            System.IO.Stream outData = null;
                            string sTmp = null;

                            // Streaming opens one POST to the handler URL, built as in Download,
                            // and every block is written into it. Otherwise StartUpload returns
                            // the server-side name that each later block and the finishing call
                            // refer to.
                            if (DDCCommand.ServerSupportsStreaming)
                            {
                                string sStreamUrl = m_sServerUrl.ToLower().Replace(@"ddcserver/service.asmx", @"DDCStream.axd");

                                httpWebClient = new ExtendedWebClient(iSize);
                                // versionpath carries the backup path, and in streaming mode it is
                                // the only way that path reaches the server.
                                AddDDCCommandInfoInRequestHeader(httpWebClient, sBackupVersion);
                                httpWebClient.Headers.Add(HttpRequestHeader.Cookie, m_cookieJar.GetCookieHeader(new System.Uri(m_sServerUrl)));


                                outData = httpWebClient.OpenWrite(sStreamUrl, "POST");
                            }
                            else
                            {
                                sTmp = svcDDCServer.StartUpload();
                            }

                            clsDDCTrace.Trace("Upload", "File on server received", sTmp);

                            int iLastPercentage = -1;
                            if (m_bShowInterface)
                            {
                                frmProg.SetProgress(GetStatusText("uploading"), 0);
                            }

                            long iStartTicks = DateTime.Now.Ticks;

                            clsDDCTrace.Trace("Upload", "Uploading(BlockSize=" + iBlockSize.ToString() + (bUpload64 ? ",base64)" : ")"));
                            try
                            {
                                while (iRead < iSize)
                                {
                                    int iTmpBlock = iBlockSize;
                                    if ((iSize - iRead) < iBlockSize)
                                    {
                                        iTmpBlock = Convert.ToInt32(iSize - iRead);
                                    }

                                    byte[] btemp = new byte[iTmpBlock];

                                    // The return value of Read is not used; iRead advances by the
                                    // requested length.
                                    stream.Read(btemp, 0, iTmpBlock);

                                    if (bUpload64)
                                    {
                                        // SplitString encodes the block and breaks it into lines,
                                        // and iTmpBlock still passes the raw byte count.
                                        string sb64 = SplitString(Convert.ToBase64String(btemp));

                                        svcDDCServer.UploadBase64(sTmp, sb64, iTmpBlock);
                                    }
                                    else
                                    {
                                        if (DDCCommand.ServerSupportsStreaming)
                                        {
                                            // or copy to stream
                                            outData.Write(btemp, 0, iTmpBlock);
                                        }
                                        else
                                        {
                                            svcDDCServer.Upload(sTmp, btemp, iTmpBlock);
                                        }
                                    }

                                    iRead += Convert.ToInt64(iTmpBlock);

                                    if (m_bShowInterface)
                                    {
                                        int iPercentage = Convert.ToInt32(((long)100 * iRead) / iSize);

                                        if (!iLastPercentage.Equals(iPercentage))
                                        {
                                            iLastPercentage = iPercentage;

                                            DateTime dateNow = System.DateTime.Now;
                                            long ticksProcessed = dateNow.Ticks;
                                            try
                                            {
                                                decimal diff = (ticksProcessed - iStartTicks) / 10000000;

                                                if (diff > 0)
                                                {
                                                    decimal speed = ((decimal)(iRead / 1024)) / diff;
                                                    frmProg.SetSpeed(speed);
                                                }
                                                else
                                                {
                                                    frmProg.SetSpeed(0);
                                                }
                                            }
                                            catch
                                            {
                                            }

                                            frmProg.SetProgress(iPercentage);
                                        }
                                    }
                                }
                                clsDDCTrace.Trace("Upload", "File on server received", sTmp);

                            }
                            catch (Exception ex)
                            {
                                clsDDCTrace.LogError("Upload", ex);
                            }
                            if (m_bShowInterface)
                            {
                                frmProg.SetProgress(GetStatusText("unpacking"), 100);
                            }


                            // The local stream closes before the finishing call and before its
                            // temporary file is deleted. It was opened without delete sharing, so
                            // the delete could not succeed while it stayed open.
                            stream.Close();

                            clsDDCTrace.Trace("Upload", "Start unpacking on server", "Backup version = " + sBackupVersion);

                            // The finalize call runs only for non-streaming uploads whose blocks were
                            // all sent. In streaming mode, disposing the request stream below ends
                            // the upload.
                            if (DDCCommand.ServerSupportsStreaming == false && iRead == iSize)
                            {
                                FinalizeOldDDCUploadProcess(sBackupVersion, sItemKey, svcDDCServer, sTmp);
                            }

                            // A block loop that threw, with the error only logged, sent less than
                            // the whole file.
                            bRet = iRead == iSize;

                            clsDDCTrace.Trace("Upload", "File unpacked on server");

                            if (DDCCommand.ServerSupportsStreaming)
                            {
                                if (outData != null)
                                {
                                    outData.Dispose();
                                }

                                if (httpWebClient != null)
                                {
                                    httpWebClient.Dispose();

                                }
                            }


                            // remove temporary file
                            try
                            {
                                System.IO.File.Delete(sTmpFile);
                            }
                            catch { }
                        }
                    }
                    else
                    {
                        clsDDCTrace.Trace("Upload", "Security issue");
                    }

                    // Disposed on both outcomes of the TearDown check.
                    svcDDCServer.Dispose();
                    if (m_bShowInterface)
                    {
                        frmProg.FadeOut();

                        frmProg.Close();
                    }

                    clsDDCTrace.Trace("Upload", "Uploading done");

                    return bRet;
                }
                else
                {
                    clsDDCTrace.Trace("Upload", "Upload failed", "Source path, target path or server url is empty");
                }

                return false;
            }
            catch (Exception exc)
            {
                clsDDCTrace.LogError("Upload", exc);
            }

            return false;
        }

        /// <summary>
        /// Tells the service that the upload is complete, trying the newest call first. If
        /// StopUploadEx2 returns false, StopUploadEx runs when an item key is given, and StopUpload
        /// runs if that also fails or there is no key. If StopUploadEx2 throws, the same chain runs
        /// without it, and if StopUploadEx throws as well, StopUpload is called from the inner
        /// catch. An exception from that last call reaches Upload's outer catch.
        /// </summary>
        private void FinalizeOldDDCUploadProcess(string sBackupVersion, string sItemKey, TelreNor.svcDDCServer.Service svcDDCServer, string sFileOnServer)
        {
            // stopupload sends the name of the temporary file back as parameter and server expects this name back as parameter, not the full path:
            // we now use the built-in web service method from past
            try
            {
                if (svcDDCServer.StopUploadEx2(m_sServerPath, sFileOnServer, sBackupVersion, sItemKey, m_DDCCommand.UserName) == false)
                {
                    if (sItemKey.Length == 0 || svcDDCServer.StopUploadEx(m_sServerPath, sFileOnServer, sBackupVersion, sItemKey) == false)
                    {
                        //this is fallback for old DDCServer
                        svcDDCServer.StopUpload(m_sServerPath, sFileOnServer, sBackupVersion);

                        clsDDCTrace.Trace("Upload", "End upload(2) without item key " + (sItemKey.Length == 0 ? "(no item key passed)" : "(fallback for old server)"));
                    }
                }
                else
                {
                    clsDDCTrace.Trace("Upload", "End upload(2) (item key = " + sItemKey + ")");
                }
            }
            catch
            {
                //this is fallback for old DDCServer
                try
                {
                    if (sItemKey.Length == 0 || svcDDCServer.StopUploadEx(m_sServerPath, sFileOnServer, sBackupVersion, sItemKey) == false)
                    {
                        svcDDCServer.StopUpload(m_sServerPath, sFileOnServer, sBackupVersion);


                        clsDDCTrace.Trace("Upload", "End upload without item key " + (sItemKey.Length == 0 ? "(no item key passed)" : "(fallback for old server)"));
                    }
                    else
                    {
                        clsDDCTrace.Trace("Upload", "End upload (item key = " + sItemKey + ")");
                    }
                }
                catch
                {
                    svcDDCServer.StopUpload(m_sServerPath, sFileOnServer, sBackupVersion);

                    clsDDCTrace.Trace("Upload", "End upload (StopUploadEx not supported by server)");
                }
            }
        }

        /// <summary>
        /// Returns the server's own LockFile answer when that call works. A SOAP fault or another
        /// error falls back to OpenDoc, which yields "OK" or "FAILED" and, on success, records the
        /// lock in the registry. An empty string means no answer: an empty user name or item key,
        /// no connection, or an exception.
        /// </summary>
        public string LockFile(string sUserName, string sBlobItemKey, string sLocalFilePath)
        {
            string sRet = String.Empty;

            try
            {
                if (sUserName.Length > 0 && sBlobItemKey.Length > 0)
                {
                    using (TelreNor.svcDDCServer.Service svcDDCServer = InitServer(ref m_sServerUrl, UnlockCode))
                    {
                        if (svcDDCServer != null && svcDDCServer.TearDown(UnlockCode))
                        {
                            try
                            {
                                // Returning inside the using block still disposes the proxy.
                                return svcDDCServer.LockFile(sUserName, sBlobItemKey);
                            }
                            catch (SoapException)
                            {
                                // older server versions do not support LockFile, fall back
                            }
                            catch (Exception ex)
                            {
                                clsDDCTrace.LogError("svcDDCServer.LockFile", ex);
                            }

                            // old version: make OpenDoc act as exclusive lock
                            bool b = svcDDCServer.OpenDoc(sUserName, sBlobItemKey);
                            if (b)
                            {
                                RegisterLock(sUserName, sBlobItemKey, sLocalFilePath);
                            }

                            sRet = (b ? "OK" : "FAILED");
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                clsDDCTrace.LogError("LockFile", ex);
            }

            return sRet;
        }

        /// <summary>
        /// Writes a registry lock entry before asking the server to close the document, and does
        /// not remove it here, so the entry stays for RetryUnlockFiles. Every path returns false.
        /// </summary>
        public bool UnlockFile(string sUserName, string sBlobItemKey, string sLocalFilePath)
        {
            try
            {
                if (sUserName.Length > 0 && sBlobItemKey.Length > 0)
                {
                    RegisterLock(sUserName, sBlobItemKey, sLocalFilePath);

                    using (TelreNor.svcDDCServer.Service svcDDCServer = InitServer(ref m_sServerUrl, UnlockCode))
                    {
                        if (svcDDCServer != null && svcDDCServer.TearDown(UnlockCode))
                        {
                            svcDDCServer.CloseDoc(sUserName, sBlobItemKey);
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                clsDDCTrace.LogError("UnlockFile", ex);
            }

            return false;
        }

        /// <summary>
        /// Stores the current URL, which InitServer may already have rewritten, and the unlock code
        /// as held, so RetryUnlockFiles can reconnect without this object.
        /// </summary>
        private bool RegisterLock(string sUserName, string sBlobItemKey, string sLocalFilePath)
        {
            RegLock rl = new RegLock();
            rl.BlobKey = sBlobItemKey;
            rl.UserName = sUserName;
            rl.LocalFilePath = sLocalFilePath;
            rl.ServerUrl = m_sServerUrl;
            rl.UnlockCode = m_sUnlockCode;

            return rl.WriteToRegistry();
        }

        /// <summary>
        /// Walks the registered locks. For an entry marked for checking whose local file is gone or
        /// no longer locked, it connects silently with the stored URL and unlock code, closes the
        /// document and removes the entry. It returns after the first entry released this way, so
        /// each call releases at most one. An error on one entry is logged, and the loop goes on to
        /// the next.
        /// </summary>
        public static void RetryUnlockFiles()
        {
            List<RegLock> list = RegLock.GetListFromRegistry();

            if (list != null)
            {
                foreach (RegLock rl in list)
                {
                    try
                    {
                        if (rl.ShouldCheck)
                        {
                            // A local file still in use keeps its entry for a later call; the test
                            // itself renames the file and back.
                            if (!System.IO.File.Exists(rl.LocalFilePath) || (!FileIsLocked(rl.LocalFilePath)))
                            {
                                string serverUrl = rl.ServerUrl;

                                // Silent, so a failed connect shows no box. The URL InitServer
                                // settles on goes into the local copy and is not written back to
                                // the entry.
                                using (TelreNor.svcDDCServer.Service svcDDCServer = InitServer(ref serverUrl, rl.UnlockCode, true))
                                {
                                    if (svcDDCServer != null && svcDDCServer.TearDown(rl.UnlockCode))
                                    {
                                        svcDDCServer.CloseDoc(rl.UserName, rl.BlobKey);
                                        rl.RemoveFromRegistry();

                                        return;
                                    }
                                }
                            }

                        }

                    }
                    catch (Exception ex)
                    {
                        clsDDCTrace.LogError("RetryUnlockFiles", ex);
                    }
                }
            }

        }

        /// <summary>
        /// Returns iDefault for a missing key, a missing value, a value that does not convert to
        /// int, or a registry error; only the registry error is logged.
        /// </summary>
        private int GetRegSetting(string sValue, int iDefault)
        {
            int i = iDefault;

            try
            {
                RegistryKey regkey = Registry.LocalMachine.OpenSubKey("Software\\Dorneno\\Settings");

                if (regkey != null)
                {
                    Object o = regkey.GetValue(sValue);

                    if (o != null)
                    {
                        try
                        {
                            i = Convert.ToInt32(o);
                        }
                        catch
                        {
                        }
                    }

                    regkey.Close();
                }
            }
            catch (Exception exc)
            {
                clsDDCTrace.LogError("clsFileTransfer", exc);
            }

            return i;
        }

        /// <summary>
        /// Breaks a string into lines of 76 characters, each followed by CRLF, the last line
        /// included. A 200-character input gives lines of 76, 76 and 48, which is 206 characters in
        /// all; an empty input gives an empty string.
        /// </summary>
        private string SplitString(string sIn)
        {
            StringBuilder sb = new StringBuilder();

            var iLength = sIn.Length;
            for (var i = 0; i < iLength; i += 76)
            {
                if (((iLength - i) > 76))
                {
                    sb.Append(sIn.Substring(i, 76) + "\r\n");
                }
                else
                {
                    sb.Append(sIn.Substring(i, sIn.Length - i) + "\r\n");
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Builds a service proxy that carries a session token in its SOAP header. The token is
        /// first requested from the given URL, then retried a number of times set in the registry,
        /// then requested from rewritten URLs, and the URL that worked is written back through
        /// sServerUrl. On failure the method logs, shows an error box unless bSilent is set, and
        /// returns null.
        /// </summary>
        internal static TelreNor.svcDDCServer.Service InitServer(ref string sServerUrl, string sUnlockCode, bool bSilent=false)
        {
            try
            {

                // This assignment replaces the protocol set for the whole process, so every later
                // HTTPS request, not just this service's, offers only TLS 1.2.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;
                clsDDCTrace.Trace("Init Server", "Before Init");

                TelreNor.svcDDCServer.Service svrDDCConnection = new TelreNor.svcDDCServer.Service();
                svrDDCConnection.Url = sServerUrl;

                // Sharing the static container lets cookies from the token call reach later calls
                // on the service and the streaming requests that copy them.
                svrDDCConnection.CookieContainer = m_cookieJar;

                System.Net.WebProxy proxy = System.Net.GlobalProxySelection.Select as System.Net.WebProxy;
                proxy.Credentials = System.Net.CredentialCache.DefaultCredentials;
                svrDDCConnection.Proxy = proxy;

                string sToken = TryServerConnection(svrDDCConnection, sServerUrl, sUnlockCode);

                if (String.IsNullOrEmpty(sToken))
                {
                    // The count defaults to 3 when the key or value is missing, which makes four
                    // tries in all on the original URL; a count of 0 or less leaves only the first
                    // try. A non-numeric value throws, and the method goes to the error path.
                    int iDefaultRetryCount = 3;
                    RegistryKey regkey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\dorneno\\Settings");

                    if (regkey != null)
                    {
                        Object o = regkey.GetValue("RetryServerConnectionCount", iDefaultRetryCount);

                        iDefaultRetryCount = System.Convert.ToInt32(o);
                    }

                    for (int ii = 0; ii < iDefaultRetryCount; ii++)
                    {
                        clsDDCTrace.Trace("Init Server", "Server connection retry count : " + ii.ToString());
                        sToken = TryServerConnection(svrDDCConnection, sServerUrl, sUnlockCode);
                        if (!String.IsNullOrEmpty(sToken))
                        {
                            break;
                        }
                    }
                }

                //
                //use now backward-compatible url mapping
                //
                string newUrl = sServerUrl;
                // Each fallback replaces the /DDCServer/ segment with another prefix and gets one
                // try; the https-only prefix is tried last. A URL without that segment is tried
                // again unchanged at each step.
                if (sToken.Length == 0)
                {
                    newUrl = sServerUrl.Replace(@"/DDCServer/", @"/decosweb/aspx/DDCServer/");
                    sToken = TryServerConnection(svrDDCConnection, newUrl, sUnlockCode);
                }
                if (sToken.Length == 0)
                {
                    newUrl = sServerUrl.Replace(@"/DDCServer/", @"/aspx/DDCServer/");
                    sToken = TryServerConnection(svrDDCConnection, newUrl, sUnlockCode);
                }

                if (sToken.Length == 0)
                {
                    if (sServerUrl.StartsWith("https://"))
                    {
                        newUrl = sServerUrl.Replace(@"/DDCServer/", @"/DornenoWeb/DDCServer/");
                        sToken = TryServerConnection(svrDDCConnection, newUrl, sUnlockCode);
                    }
                }

                if (sToken.Length == 0)
                {
                    // Thrown so that the catch below shows the connect-failed message with this
                    // URL.
                    throw new System.Exception("Unable to connect to a DDCServer at " + sServerUrl); ;
                }


                if (sToken != null && sToken.Length > 0)
                {
                    clsDDCTrace.Trace("Init Server", "Token found using url " + newUrl);
                    // Only a different working URL is written back, so the caller's field follows
                    // the URL that answered.
                    if (String.Compare(sServerUrl, newUrl) != 0)
                    {
                        sServerUrl = newUrl;
                    }

                    // Every later call through this proxy sends the token in this SOAP header.
                    TelreNor.svcDDCServer.Header soapMsgHeader = new TelreNor.svcDDCServer.Header();
                    soapMsgHeader.Token = sToken;

                    clsDDCTrace.Trace("Init Server", "Header Created");

                    svrDDCConnection.HeaderValue = soapMsgHeader;

                    clsDDCTrace.Trace("Init Server", "Server connection created");

                    return svrDDCConnection;
                }
                else
                {
                    clsDDCTrace.Trace("Init Server", "Failed to get Token");
                }
            }
            catch (Exception e)
            {
                clsDDCTrace.LogError("InitServer", e);

                if (m_ResReader == null)
                {
                    Initialize();
                }

                if (!bSilent)
                {
                    // The connectfailed text takes the URL in place of %1, and the exception
                    // message follows after a blank line.
                    string sError = m_ResReader.GetString("connectfailed").Replace("%1", sServerUrl);
                    sError += "\r\n\r\n" + e.Message;

                    MessageBox.Show(ActiveWindow.Active, sError, "JOIN File Control", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

            }
            return null;
        }

        /// <summary>
        /// Points the proxy at sUrl and asks for a token with the unlock code. Any exception
        /// becomes an empty string after logging, so callers test only the length. The proxy keeps
        /// the last URL tried, which is the working one when a token came back.
        /// </summary>
        private static string TryServerConnection(TelreNor.svcDDCServer.Service svrConnection, string sUrl, string sUnlockCode)
        {
            try
            {
                clsDDCTrace.Trace("Init Server", "Attempting server connection using ", sUrl);
                svrConnection.Url = sUrl;

                return svrConnection.Token(sUnlockCode);
            }
            catch (Exception e)
            {
                clsDDCTrace.Trace("TryServerConnection", "Request could not be completed. Encountered error.");
                clsDDCTrace.LogError("TryServerConnection", e);
            }

            return String.Empty;
        }

        public static string LastError
        {
            get
            {
                return m_sLastError;
            }
        }

        /// <summary>
        /// GetString returns null for a resource name it does not find; an exception, such as one
        /// from a null reader, returns the exception's message as the status text.
        /// </summary>
        private string GetStatusText(string sResourceText)
        {
            try
            {
                return m_ResReader.GetString(sResourceText);
            }
            catch (Exception e)
            {
                return e.Message;
            }
        }

        /// <summary>
        /// The setter decrypts and then re-encrypts, so the getter always returns the encrypted
        /// form produced by DornenoEncrypt.
        /// </summary>
        public string UnlockCode
        {
            set
            {
                string sClear = Dorneno.DornenoSec.DornenoDecrypt(value);
                m_sUnlockCode = Dorneno.DornenoSec.DornenoEncrypt(sClear);
            }

            get
            {
                return m_sUnlockCode;
            }
        }

        /// <summary>
        /// Cuts a string at its first NUL character: "abc\0xyz" gives "abc", and a string without
        /// NUL comes back unchanged.
        /// </summary>
        public static string sRet(string sIn)
        {
            int iLength = sIn.IndexOf('\0');

            if (iLength >= 0)
            {
                return sIn.Substring(0, iLength);
            }

            return sIn;
        }

        public static string GetUrlFromServerName(string sServerName, bool bSecureWebServer)
        {
            string sDefaultWebsite = @"DDCServer";
            string sWebsite = "";

            if (sServerName.Trim().Length == 0)
            {
                return String.Empty;
            }

            try
            {
                RegistryKey regkey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\dorneno\\Settings");

                if (regkey == null)
                {
                    sWebsite = sDefaultWebsite;
                }
                else
                {
                    Object o = regkey.GetValue("WebServiceName", (Object)sDefaultWebsite);

                    sWebsite = o.ToString();
                }
            }
            catch
            {
                sWebsite = sDefaultWebsite;
            }

            string sPath = "";

            sServerName = sServerName.Trim();
            // With a scheme present, AssemblePathOrUrl removes one trailing slash from the name,
            // so a name ending in / still gets a single slash before the site.
            if (sServerName.IndexOf("http://") > -1 || sServerName.IndexOf("https://") > -1)
            {
                sPath = AssemblePathOrUrl(sServerName, sWebsite) + @"/" + @"Service.asmx";
            }
            else
            {
                if (bSecureWebServer)
                {
                    sPath = @"https://" + sServerName + @"/" + sWebsite + @"/" + @"Service.asmx";
                }
                else
                {
                    sPath = @"http://" + sServerName + @"/" + sWebsite + @"/" + @"Service.asmx";
                }
            }

            return sPath;
        }

        private bool WebDAVServerExists()
        {
            return WebDAVServerExists(string.Empty);
        }


        /// <summary>
        /// WebDAV must hold an absolute URL, since the Uri is built before the try. PROPFIND with
        /// Depth 0 asks only for the properties of that resource, under the caller's Windows
        /// credentials. Any response counts as success; HttpWebRequest throws for error statuses
        /// and network failures, which gives false.
        /// </summary>
        private bool WebDAVServerExists(string sServerName)
        {
            if (sServerName.Length == 0)
            {
                sServerName = WebDAV;
            }


            System.Uri ServerUri = new Uri(System.Web.HttpUtility.UrlPathEncode(sServerName));
            System.Net.HttpWebRequest ServerRequest = System.Net.WebRequest.Create(ServerUri) as HttpWebRequest;

            ServerRequest.Headers.Add("Depth", "0");
            ServerRequest.Method = "PROPFIND";
            ServerRequest.Credentials = System.Net.CredentialCache.DefaultCredentials;
            try
            {
                System.Net.HttpWebResponse ServerResponse = ServerRequest.GetResponse() as System.Net.HttpWebResponse;
                // A response left open keeps its connection, and with two of them taken the next request to the server waits.
                ServerResponse?.Close();

                if (ServerResponse != null)
                    return true;
            }
            catch
            {
            }

            return false;
        }

        /// <summary>
        /// PUTs the file at sClientPath to sServerPath with the caller's Windows credentials,
        /// copying in 32 KiB chunks. AllowWriteStreamBuffering keeps the whole body in memory until
        /// the request is sent. Only 201 Created and 200 OK count as success; an error status makes
        /// GetResponse throw, and false is returned.
        /// </summary>
        private bool WebDAVUploadFile(string sServerPath, string sClientPath)
        {
            try
            {
                System.Net.HttpWebRequest putRequest = (HttpWebRequest)System.Net.HttpWebRequest.Create(System.Web.HttpUtility.UrlPathEncode(sServerPath));
                putRequest.Method = "PUT";
                putRequest.AllowWriteStreamBuffering = true;

                putRequest.Headers.Add("Dorneno", "DDC");
                putRequest.Credentials = System.Net.CredentialCache.DefaultCredentials;

                Stream newDocStream = putRequest.GetRequestStream();

                FileStream newDocFile = new FileStream(sClientPath, FileMode.Open,
                    FileAccess.Read, FileShare.ReadWrite);
                int bytes;

                int filelength = 0;
                try
                {
                    byte[] bytesRead = new byte[32768];

                    // Reads until the local file returns zero bytes; filelength adds up the bytes
                    // actually read.
                    while ((bytes = newDocFile.Read(bytesRead, 0, bytesRead.Length)) > 0)
                    {
                        newDocStream.Write(bytesRead, 0, bytes);
                        filelength = filelength + bytes;
                    }
                }
                catch (Exception ex)
                {
                    clsDDCTrace.LogError("WebDAVUploadFile (Failed to write file to stream", ex);
                }

                newDocFile.Close();

                newDocStream.Close();

                putRequest.Headers.Add("ContentLength", filelength.ToString());

                // The response is closed after the check, so that its connection is free for the
                // next request.

                using (HttpWebResponse response = (HttpWebResponse)putRequest.GetResponse())
                if (response.StatusCode == HttpStatusCode.Created ||
                    response.StatusCode == HttpStatusCode.OK)
                    return true;

                return false;
            }
            catch (Exception ex)
            {
                clsDDCTrace.Trace("WebDAVUploadFile (File Access Error)", "Can not copy file on Remote Host.");
                clsDDCTrace.LogError("WebDAVUploadFile (File Access Error)", ex);

                return false;
            }
        }

        /// <summary>
        /// Strips one trailing slash and cuts at the last forward slash; if that changed nothing,
        /// it does the same with backslashes. "C:\docs\sub\" gives "C:\docs". A separator at index
        /// 0 does not count, so "/docs" comes back unchanged, and so does "docs/", with no other
        /// forward slash.
        /// </summary>
        public static string GetParentPath(string sPath)
        {
            string sParent = sPath;
            try
            {
                if (sPath.EndsWith(@"/"))
                {
                    sPath = sPath.Substring(0, sPath.Length - 1);
                }
                int pos = sPath.LastIndexOf(@"/");
                if (pos > 0) sParent = sPath.Substring(0, pos);
                if (sPath.Length == sParent.Length)
                {
                    if (sPath.EndsWith(@"\"))
                    {
                        sPath = sPath.Substring(0, sPath.Length - 1);
                    }
                    pos = sPath.LastIndexOf(@"\");
                    if (pos > 0) sParent = sPath.Substring(0, pos);
                }
            }
            catch
            {
                clsDDCTrace.Trace("GetParentDirectory", "Failure : sPath = " + sPath);
            }

            return sParent;
        }
        /// <summary>
        /// Joins with exactly one separator. Trailing spaces and one trailing separator come off
        /// sPath, one leading separator comes off sFile, and a backslash is used if sPath contains
        /// one, otherwise a forward slash. "share\docs\" and "a.txt" give "share\docs\a.txt". An
        /// exception, such as from a null argument, returns an empty string.
        /// </summary>
        public static string AssemblePathOrUrl(string sPath, string sFile)
        {
            var result = String.Empty;
            try
            {
                sPath = sPath.TrimEnd();

                if (sPath.EndsWith(@"\") || sPath.EndsWith("/") || sPath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
                {
                    sPath = sPath.Substring(0, sPath.Length - 1);
                }

                if (sFile.StartsWith(@"\") || sFile.StartsWith(@"/") || sFile.StartsWith(System.IO.Path.DirectorySeparatorChar.ToString()))
                {
                    sFile = sFile.Substring(1);
                }

                if (sPath.IndexOf(@"\") >= 0)
                {
                    result = sPath + @"\" + sFile;
                }
                else
                {
                    result = sPath + @"/" + sFile;
                }
            }
            catch
            {
                clsDDCTrace.Trace("AssemblePathOrUrl", "Failure: - sPath = " + sPath + " sFile = " + sFile );
            }

            return result;
        }

        /// <summary>
        /// Only the SOAP Download keeps its proxy in m_svcDDCServer; Upload and the lock calls hold
        /// theirs in locals, so only a running download is reached. Abort cancels a call in
        /// progress on that proxy, while the HTTP file transfer uses its own WebClient, which this
        /// does not touch. Errors are only traced.
        /// </summary>
        public void AbortDDCServerProcess()
        {
            try
            {
                if (m_svcDDCServer != null)
                {
                    m_svcDDCServer.Abort();
                }
            }
            catch (Exception exc)
            {
                clsDDCTrace.Trace("AbortDDCServerProcess", exc.Message);
            }
        }


        public bool HideFileNotFoundDDCMessage
        {
            get
            {
                return m_bHideFileNotFoundDDCMessage;
            }
            set
            {
                m_bHideFileNotFoundDDCMessage = value;
            }
        }
    }
}
