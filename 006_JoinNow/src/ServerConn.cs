/*
 * Wraps a generated web-service proxy for the document server and gives the client one object per
 * environment for login, file upload and download, locking, check-in and check-out, list and table
 * lookups, and server option queries. The constructor builds the authentication header and
 * attaches the process-wide cookie jar. It then resolves the service URL by probing candidate
 * paths. Many public methods first call Connected, which rewrites the proxy timeout from the
 * environment setting, then forward to the proxy and turn failure into an empty string, null, zero
 * or false. Several options and lookups are cached in instance fields that use -1 for "not yet
 * asked", and three numeric settings live in static fields shared by all instances once their Init
 * methods have run.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Xml;
using System.Data;
using System.IO;
using System.Runtime.InteropServices;
using System.Diagnostics;
using Microsoft.Win32;
using JoinNow;
using JoinNow.Entities;
using JoinNow.JoinNowServer;

public class ServerConn
{
    /// <summary>
    /// Static, so every ServerConn in the process hands the same container to its proxy, and
    /// cookies set by the server in one connection are sent by all others.
    /// </summary>
    internal static System.Net.CookieContainer CookieJar { get; set; } = new System.Net.CookieContainer();

    /// <summary>
    /// Holds the sentinel 32767 until InitClientTimeOffSet stores a server answer. Because the
    /// field is static, the offset is fetched at most once per process unless a failure sets it to
    /// 0.
    /// </summary>
    private static int m_iClientTimeOffSet = INVALIDCLIENTTIMEOFFSET;
    public const int INVALIDCLIENTTIMEOFFSET = 32767;
    /// <summary>
    /// Default used until InitMinStrictFilterLength succeeds, and restored when it fails.
    /// </summary>
    private static int m_iMinStrictFilterLength = 4;
    private static string m_sRootItemTypes = string.Empty;
    /// <summary>
    /// Default 50 is kept until InitDisableCompression succeeds, and is put back when the server
    /// call throws.
    /// </summary>
    private static int m_iDisableCompression = 50;

    /// <summary>
    /// Created on first access through the Header property. The same instance is handed to the
    /// proxy in the constructor.
    /// </summary>
    JoinNow.JoinNowServer.AuthHeader m_Header;
    /// <summary>
    /// Filled by InitializeServer from the resolved service URL, and stays null when the client is
    /// disabled or initialization throws.
    /// </summary>
    public string DownloadUrl = null;

    JoinNowEnvironment m_oEnvironment;

    JoinNow.JoinNowServer.Server Server = new JoinNow.JoinNowServer.Server();
    /// <summary>
    /// Exposes the live proxy object, so callers share its URL, timeout and header with this class.
    /// </summary>
    internal JoinNow.JoinNowServer.Server Proxy { get { return Server; } }
    string m_User = string.Empty;
    private int m_iDatabaseType = -1;

    string m_sExternalBookList;
    /// <summary>
    /// Tri-state cache, as are the other int option fields below: -1 means the server has not been
    /// asked yet, 0 means false and 1 means true.
    /// </summary>
    int m_iMethodAvail_GetFilteredListItems = -1;
    string m_sExtensionItemKey = string.Empty;
    string m_sExtensionValue = string.Empty;
    string m_sDocumentNameItemKey = string.Empty;
    string m_sDocumentNameValue = string.Empty;
    int m_iAppendFileDescriptionToAttachmentNames = -1;
    int m_iReverseFromToEmailAddress = -1;
    int m_iDisableLocalTableCaching = -1;
    int m_iClientMerge = -1;
    int m_iRemoveExecutableCodeFromOffice = -1;
    JoinNow.FileChecksum m_fileChecksum;
    /// <summary>
    /// Created lazily on first use. GetDocumentName records every title it returns here.
    /// </summary>
    internal JoinNow.FileChecksum FileChecksum
    {
        get
        {
            if (m_fileChecksum == null)
            {
                m_fileChecksum = new FileChecksum();
            }
            return m_fileChecksum;
        }
    }
    /// <summary>
    /// The header must be filled before InitializeServer runs, because SetServerLocation
    /// immediately calls TestConnection through the proxy that carries this header.
    /// </summary>
    public ServerConn(bool bShowInitWindow, string sUser, string sLanguage,
                    bool bShowErrorMessage, JoinNowEnvironment oEnvironment, string sCurrentProcessName)
    {
        try
        {
            // Passed by ref to the encryption call, which may fill it; the value is not used
            // afterwards in this constructor.
            string sKey = string.Empty;

            User = sUser;

            Header.ClientId = Common.DornenoGetUID();
            // SessionId is derived from the bare client id before the encrypted user name is
            // appended on the next step, so swapping these two lines would change the session id
            // sent to the server.
            Header.SessionId = Common.DornenoEncrypt(Header.ClientId,
                                              ref sKey);

            Header.ClientId += Dorneno.DornenoSec.DornenoEncrypt(sUser);
            // m_oEnvironment is still null at this point, so User returns the sUser value just
            // assigned, not the environment's user name.
            Header.UserId = User;
            Header.Language = sLanguage;

            // Assigns the header object itself, so the ClientApplicationId set below is still seen
            // by the proxy.
            Server.AuthHeaderValue = Header;
            Server.CookieContainer = CookieJar;

            // An empty or null name falls back to the running process name. Either way it is
            // upper-cased, so "winword" becomes "WINWORD".
            if (sCurrentProcessName == null || sCurrentProcessName.Length == 0)
            {
                Header.ClientApplicationId =
                   System.Diagnostics.Process.GetCurrentProcess().ProcessName.ToUpper();
            }
            else
            {
                Header.ClientApplicationId = sCurrentProcessName.ToUpper();
            }

            // With no environment passed in, the shared current environment is used.
            // InitializeServer reads ServerLocation from it.
            if (oEnvironment == null)
            {
                m_oEnvironment = Common.CurrentEnvironment;
            }
            else
            {
                m_oEnvironment = oEnvironment;
            }

            InitializeServer(bShowInitWindow);
        }
        catch (System.Exception ex)
        {
            // Any exception is only logged, which can leave the object without an environment or a
            // resolved URL. Later calls then depend on Connected and the proxy's own behaviour.
            Common.LogError(ex, "clsServerConn.New");
        }
    }
    public JoinNow.JoinNowServer.AuthHeader Header
    {
        get
        {
            if (m_Header == null)
            {
                m_Header = new AuthHeader();
            }
            return m_Header;
        }
    }

    /// <summary>
    /// Once an environment with a user is attached, each read overwrites m_User with that user's
    /// name, so a value set through the setter is replaced on the next read.
    /// </summary>
    public string User
    {
        get
        {
            if (m_oEnvironment != null && m_oEnvironment.User != null)
            {
                m_User = m_oEnvironment.User.UserName;
            }
            return m_User;
        }
        set { m_User = value; }
    }

    /// <summary>
    /// Does nothing when the client is disabled, which leaves the proxy URL and DownloadUrl unset.
    /// </summary>
    private void InitializeServer(bool bShowInitWindow)
    {
        try
        {
            if (JoinNow.mdlIsDisabled.IsDisabled == false)
            {
                // "/DornenoDirect.asmx" is appended to the configured server location, and
                // SetServerLocation lower-cases the result.
                string sServer = m_oEnvironment.ServerLocation + "/DornenoDirect.asmx";
                SetServerLocation(sServer);
                // Relies on SetServerLocation having lower-cased the URL. For example,
                // ".../dornenodirect.asmx" becomes ".../download".
                DownloadUrl = Server.Url.Replace("dornenodirect.asmx", "download");
                Server.UserAgent = Common.JoinNowUserAgent;
                // Routes requests through the system proxy with the logged-on Windows credentials.
                Server.Proxy = System.Net.GlobalProxySelection.Select;
                Server.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials;
            }
        }
        catch (System.Exception ex)
        {
            Common.LogError(ex, "clsServerConn.InitializeServer");
        }
    }

    /// <summary>
    /// Asks the server on every call, with no caching, unlike the tri-state option properties.
    /// </summary>
    internal bool StreamingSupported()
    {
        if (Connected() == false) return false;

        return Server.GetOption("StreamFilesFromSource");
    }

    internal bool WebDavSupported()
    {
        if (Connected() == false) return false;

        return Server.GetOption("EnableWebDavInJoinNow");
    }

    /// <summary>
    /// Caches the server option on first call without a Connected check, so after TearDown the
    /// first uncached read throws.
    /// </summary>
    internal bool RemoveExecutableCodeFromOffice()
    {
        if (m_iRemoveExecutableCodeFromOffice < 0)
        {
            if (Server.GetOption("RemoveExecutableCodeFromOfficeDoc"))
                m_iRemoveExecutableCodeFromOffice = 1;
            else
                m_iRemoveExecutableCodeFromOffice = 0;
        }

        return m_iRemoveExecutableCodeFromOffice == 1;
    }

    /// <summary>
    /// Resolves the endpoint by trial. The lower-cased URL is kept if it already contains "/aspx/"
    /// or answers TestConnection. Otherwise "/decosdirect/" is rewritten first to
    /// "/decosweb/aspx/decosdirect/" and then to "/aspx/decosdirect/", and each candidate is
    /// tested. If none answers, the original is restored. A URL without "/decosdirect/" gives
    /// candidates equal to the original.
    /// </summary>
    public void SetServerLocation(string sServerUrl)
    {
        bool bTestConnectionResult = false;

        // Try server endpoint received from service configuration          
        Server.Url = sServerUrl = sServerUrl.ToLower();

        // TestConnection here is not wrapped in a try, so a throwing probe ends the method.
        // InitializeServer then logs the exception.
        bTestConnectionResult = Server.TestConnection();

        // Test JoinNow-directory 
        if ((sServerUrl.IndexOf("/aspx/") >= 0) | bTestConnectionResult)
        {
            Server.Url = sServerUrl;
            return;
        }

        // Try /decosweb/aspx
        Server.Url = sServerUrl.Replace("/decosdirect/", "/decosweb/aspx/decosdirect/");
        bTestConnectionResult = Server.TestConnection();

        if (bTestConnectionResult == false)
        {
            // Try /aspx            
            Server.Url = sServerUrl.Replace("/decosdirect/", "/aspx/decosdirect/");
            bTestConnectionResult = Server.TestConnection();
        }

        if (bTestConnectionResult == false)
        {
            // Incorrect, but set to original JoinWeb value to allow error presentation
            Server.Url = sServerUrl;
        }
    }

    public string URL
    {
        get { return Server.Url; }
        set { Server.Url = value; }
    }

    /// <summary>
    /// Fetched once per instance and cached. A server answer of -1 is indistinguishable from "not
    /// asked" and is requested again on every read.
    /// </summary>
    public int DatabaseType
    {
        get
        {
            if (Connected() == false) return -1;
            if (m_iDatabaseType == -1)
            {
                m_iDatabaseType = Server.GetDatabaseType();
            }
            return m_iDatabaseType;
        }
    }

    /// <summary>
    /// The first read probes GetFilteredListItems through IsMethodAvailable, which really invokes
    /// it with null arguments. Later reads only use the cached result.
    /// </summary>
    public bool FilterAsXML
    {
        get
        {
            bool bFilterAsXml = false;
            if (m_iMethodAvail_GetFilteredListItems == -1)
            {
                if (IsMethodAvailable("GetFilteredListItems") == true)
                {
                    m_iMethodAvail_GetFilteredListItems = 1;
                }
                else
                {
                    m_iMethodAvail_GetFilteredListItems = 0;
                }
            }
            if (m_iMethodAvail_GetFilteredListItems == 1)
            {
                // DSS return dataset was LEGACY 
                bFilterAsXml = true;
            }
            else
            {
                bFilterAsXml = false;
            }
            return bFilterAsXml;
        }
    }

    public bool Connected()
    {
        return Connected(false);
    }

    /// <summary>
    /// Does not contact the server. It sets the proxy timeout from the environment's TimeOut string
    /// and reports true. It returns false only when that assignment throws, for example after
    /// TearDown has set the proxy to null.
    /// </summary>
    public bool Connected(bool bNoErrorMessage)
    {
        bool bConnected = false;
        try
        {
            bConnected = false;
            int iTimeout = 0;
            try
            {
                // A missing, null or non-numeric TimeOut, or a null environment, is caught by the
                // inner catch, so iTimeout becomes 15000 ms.
                iTimeout = int.Parse(m_oEnvironment.TimeOut);
            }
            catch
            {
                iTimeout = 15000;
            }
            // Every call rewrites the proxy timeout. A longer timeout set elsewhere therefore
            // lasts only until the next Connected call.
            Server.Timeout = iTimeout;
            bConnected = true;
        }
        catch (System.Exception ex)
        {
            try
            {
                Common.LogError(ex, "clsServerConn.Connected()");
            }
            catch
            {
                //If an error occurs in error handling logging, continue:
            }
            return false;
        }
        return bConnected;
    }

    /// <summary>
    /// Remembers one key and its extension. A repeat request for the same key returns the stored
    /// value without a server call. A server answer like "docx" is stored as ".docx".
    /// </summary>
    public string GetExtension(string sItemKey)
    {
        if (sItemKey != m_sExtensionItemKey)
        {
            if (Connected() == false) return string.Empty;
            m_sExtensionValue = Server.GetExtension(sItemKey);
            if ((m_sExtensionValue.Length > 0) && !(m_sExtensionValue.StartsWith(".")))
            {
                m_sExtensionValue = "." + m_sExtensionValue;
            }
            // Don't cache invalid values
            if (m_sExtensionValue != ".dorneno")
            {
                // The value is stored either way, but the key is remembered only when the value is
                // not ".dorneno", so the next request for that key asks the server again.
                m_sExtensionItemKey = sItemKey;
            }
        }
        return m_sExtensionValue;
    }

    /// <summary>
    /// The one-entry cache is updated before the server call and is kept even if the server reports
    /// failure.
    /// </summary>
    public bool SetExtension(string sItemKey, string sNewExtension)
    {
        bool bSetExtension = false;
        if (Connected() == false) return bSetExtension;
        m_sExtensionItemKey = sItemKey;
        m_sExtensionValue = sNewExtension;
        bSetExtension = Server.SetExtension(sItemKey, sNewExtension);
        return bSetExtension;
    }

    public bool TestConnection()
    {
        try
        {
            return Server.TestConnection();
        }
        catch
        {
            //Return False as we could not connect to the Server.
            return false;
        }
    }

    /// <summary>
    /// After this the proxy is null. Connected then returns false, while methods that skip that
    /// check will throw.
    /// </summary>
    public void TearDown()
    {
        Server.Abort();
        Server = null;
    }

    public string GetUser(string sUser)
    {
        if (Connected() == false) return string.Empty;
        return Server.GetUser(sUser);
    }

    /// <summary>
    /// Returns 0 when Connected fails. Otherwise the value comes straight from the server login.
    /// </summary>
    public int Login(string sUser, string sPassWord)
    {
        int iLogin = 0;
        if (Connected() == false) return iLogin;

        // The availability probe itself invokes StoreClientVersion with a null argument before the
        // real call on the next line.
        if (IsMethodAvailable("StoreClientVersion"))
        {
            Server.StoreClientVersion(GetClientVersion());
        }

        iLogin = Server.Login(sUser, sPassWord);
        return iLogin;
    }

    internal string GetServerVersion()
    {
        if (Connected() == false) return null;
        return Server.GetServerVersion();
    }

    /// <summary>
    /// Changes only the proxy header's UserId. m_User and the environment user are not touched.
    /// </summary>
    public void SetUser(string sNewUser)
    {
        Server.AuthHeaderValue.UserId = sNewUser;
    }

    public string StartFileUpload(string sItemKey)
    {
        if (Connected() == false) return string.Empty;
        return Server.StartUpload(sItemKey);
    }

    /// <summary>
    /// Does not call Connected, so the timeout in force is whatever was last set.
    /// </summary>
    public bool SetFilePart(string sItemKey, string sFile, Byte[] btFilePart, long lOffset)
    {
        return Server.UploadFilePart(sItemKey, sFile, btFilePart, lOffset);
    }

    /// <summary>
    /// Returns the opposite of the server's EndUpload result. An exception is logged and also
    /// yields false, and a failed Connected check yields true.
    /// </summary>
    public bool EndFileUpload(string sItemKey, string sTempFile, bool bCreateFileVersion)
    {
        if (Connected() == false)
        {
            return true;
        }
        bool bEndFileUpload = false;
        int iTimeoutSave = 0;
        // Read after Connected has run, so the saved value is the environment timeout. The finally
        // block restores it after the 90-second call.
        iTimeoutSave = Server.Timeout;
        try
        {
            Server.Timeout = 90000;
            bEndFileUpload = Server.EndUpload(sItemKey, sTempFile, bCreateFileVersion);
        }
        catch (System.Exception ex)
        {
            bEndFileUpload = true;
            Common.LogError(ex, "EndFileUpload");
        }
        finally
        {
            Server.Timeout = iTimeoutSave;
        }
        return bEndFileUpload ? false : true;
    }

    /// <summary>
    /// Uses a 90-second timeout for the blob call and restores the previous one afterwards. An
    /// exception is logged and gives an empty string, and lFileSize is then left as the server call
    /// left it.
    /// </summary>
    public string DownloadFile(string sItemKey, ref long lFileSize)
    {
        if (Connected() == false) return string.Empty;

        int iTimeout = 0;
        string sFile = null;
        sFile = string.Empty;
        iTimeout = Server.Timeout;
        try
        {
            Server.Timeout = 90000;
            sFile = Server.DownloadBlob(sItemKey, ref lFileSize);
        }
        catch (System.Exception ex)
        {
            Common.LogError(ex, "DownloadFile");
        }
        finally
        {
            Server.Timeout = iTimeout;
        }
        return sFile;
    }

    /// <summary>
    /// Fires the async proxy call and returns without waiting for it or seeing its outcome.
    /// </summary>
    public void EndFileDownload(string sItemKey, string sFile)
    {
        if (Connected() == false) return;
        //Improve server performance.
        Server.EndDownloadAsync(sItemKey, sFile);
    }

    // pass item key as input, which returns xmldata containing the file properties
    public string GetFileProperties(string sItemKey)
    {
        if (Connected() == false) return string.Empty;
        return Server.GetFileProperties(sItemKey);
    }

    public void SetFileSubject(String sItemKey, String sSubject)
    {
        if (Connected() == false) return;
        Server.SetFileSubject(sItemKey, sSubject);
    }

    public bool IsReadOnly(string sItemKey)
    {
        bool bIsReadOnly = false;
        if (Connected() == false) return bIsReadOnly;

        bIsReadOnly = Server.IsReadOnly(sItemKey);
        return bIsReadOnly;
    }

    public bool IsDornenoDirectUser(string sUser)
    {
        bool bIsDornenoDirectUser = false;
        if (Connected() == false) return bIsDornenoDirectUser;

        bIsDornenoDirectUser = Server.IsDornenoDirectUser(sUser);
        return bIsDornenoDirectUser;
    }

    public bool HasAccess(string sItemKey)
    {
        bool bHasAccess = false;
        if (Connected() == false) return bHasAccess;

        bHasAccess = Server.HasAccess(sItemKey);
        return bHasAccess;
    }

    //Note : This function is called only while merging dotmerge files.
    //If server side merging is used the file is not inserted in database using this call.
    public void InsertItem(string sXML, string sExtension)
    {
        if (Connected() == false) return;
        // The 30-second timeout is not restored here. It lasts until the next Connected call
        // resets it.
        Server.Timeout = 30000;
        Server.InsertItem(sXML, sExtension);
    }

    public string GetTemplates(string sBookKey)
    {
        if (Connected() == false) return string.Empty;
        return Server.GetTemplates(sBookKey);
    }

    //Improve performance by calling the server instead of fetching all the blobs and merging locally.
    public void MergeRTFFile(string sDocumentItemKey, string sBlobItemKey, string sTemplate)
    {
        if (Connected() == false) return;
        Server.MergeRTFFile(sDocumentItemKey, sBlobItemKey, sTemplate);
    }

    public string GetDotMergeFile(string sBlobItemKey, string sTemplate, ref long lFileSize)
    {
        if (Connected() == false) return string.Empty;
        return Server.GetDotMergeFile(sBlobItemKey, sTemplate, ref lFileSize);
    }

    public string GetClientVersion()
    {
        //Get JOIN Now assembly version        
        try
        {
            if (Connected() == false) return string.Empty;

            System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
            System.Reflection.AssemblyName assemblyName = assembly.GetName();

            return assemblyName.Version.ToString();
        }
        catch
        {
            return string.Empty;
        }
    }

    /// <summary>
    /// Probes by reflection on the proxy type. If a public method of that name exists, it is
    /// invoked with every argument null, so the probe does whatever that server method does.
    /// Success means the call returned without throwing.
    /// </summary>
    public bool IsMethodAvailable(string sMethodName)
    {
        // try to invoke the method. if succesfull, return true, if failed, return false

        bool bIsMethodAvailable = false;
        try
        {
            if (Server.GetType().GetMethod(sMethodName) != null)
            {
                try
                {
                    // The array has one null per declared parameter. For a two-parameter method
                    // the server receives (null, null).
                    Object[] iParameters = new Object[Server.GetType().GetMethod(sMethodName).GetParameters().Length];
                    Server.GetType().GetMethod(sMethodName).Invoke(Server, iParameters);
                    bIsMethodAvailable = true;
                }
                catch (System.MissingMemberException ex)
                {
                    // Reached when the invoked member is missing at run time, and the result is
                    // false.
                    JoinNow.Common.LogError(ex, "IsMethodAvailable");
                    bIsMethodAvailable = false;
                }
            }
        }
        catch (System.Exception ex)
        {
            // Also catches exceptions thrown by the server call, which reflection wraps, and an
            // ambiguous match for an overloaded name. Both give false.
            JoinNow.Common.LogError(ex, "IsMethodAvailable");
            bIsMethodAvailable = false;
        }
        return bIsMethodAvailable;
    }

    public bool AppendFileDescriptionToAttachmentNames
    {
        get
        {
            if (m_iAppendFileDescriptionToAttachmentNames < 0)
            {
                if (Server.GetOption("AppendFileDescriptionToAttachmentNames"))
                    m_iAppendFileDescriptionToAttachmentNames = 1;
                else
                    m_iAppendFileDescriptionToAttachmentNames = 0;
            }

            return m_iAppendFileDescriptionToAttachmentNames == 1;
        }
    }

    /// <summary>
    /// Only the first success is kept. If the call throws, the offset becomes 0, which is no longer
    /// the sentinel, so later calls do not retry.
    /// </summary>
    public void InitClientTimeOffSet()
    {
        // try to get the offset of the client's clock from the server

        if (Connected() == true)
        {
            try
            {
                // Sends the client's current time as a timestamp. The server replies with the
                // difference from its own clock.
                if (m_iClientTimeOffSet == INVALIDCLIENTTIMEOFFSET)
                {
                    m_iClientTimeOffSet = Server.GetClientTimeOffset(Common.Date2Timestamp(DateTime.Now));
                }
            }
            catch (System.Exception ex)
            {
                Common.LogError(ex, "GetClientTimeOffSet");
                m_iClientTimeOffSet = 0;
            }
        }
    }

    public static int ClientTimeOffSet
    {
        get
        {
            return m_iClientTimeOffSet;
        }
    }

    /// <summary>
    /// Unlike the time offset, this value is fetched again on every call while Connected succeeds.
    /// </summary>
    public void InitDisableCompression()
    {
        // try to get DISABLECOMPRESSION from the server

        if (Connected() == true)
        {
            try
            {
                m_iDisableCompression = Server.DisableCompression();
            }
            catch (System.Exception ex)
            {
                Common.LogError(ex, "InitDisableCompression");
                m_iDisableCompression = 50;
            }
        }
    }

    public static int DisableCompression
    {
        get
        {
            return m_iDisableCompression;
        }
    }

    /// <summary>
    /// Like InitDisableCompression, this fetches again on each call and falls back to 4 when the
    /// server call throws.
    /// </summary>
    public void InitMinStrictFilterLength()
    {
        // try to get length of strict filters to use from the server

        if (Connected() == true)
        {
            try
            {
                m_iMinStrictFilterLength = Server.MinStrictFilterLength();
            }
            catch (System.Exception ex)
            {
                Common.LogError(ex, "MinStrictFilterLength");
                m_iMinStrictFilterLength = 4;
            }
        }
    }

    public static int MinStrictFilterLength
    {
        get
        {
            return m_iMinStrictFilterLength;
        }
    }

    /// <summary>
    /// Both a failed Connected check and an exception give false, meaning "not over the limit".
    /// </summary>
    public bool UploadExceedsLimit(long lFileSize)
    {
        try
        {
            if (Connected())
            {
                return Server.UploadExceedsLimit(lFileSize);
            }
        }
        catch (System.Exception ex)
        {
            Common.LogError(ex, "UploadExceedsLimit");
        }
        return false;
    }

    public string FileLockedBy(string sBlobKey)
    {
        if (Connected())
        {
            return Server.FileLockedBy(sBlobKey);
        }
        else
        {
            return string.Empty;
        }
    }

    /// <summary>
    /// The &amp;&amp; short-circuit means OpenDoc is only sent when Connected succeeds. The same
    /// holds for UnlockFile with CloseDoc.
    /// </summary>
    public bool LockFile(string sBlobKey)
    {
        return Connected() && Server.OpenDoc(sBlobKey);
    }

    public bool UnlockFile(string sBlobKey)
    {
        return Connected() && Server.CloseDoc(sBlobKey);
    }

    /// <summary>
    /// Converts the ODMA key to an item key for the active environment, then caches one key and
    /// title pair as GetExtension does.
    /// </summary>
    public string GetDocumentName(string sOdmaKey)
    {
        string sItemKey = Common.Odma2Dorneno(sOdmaKey,
                                            Common.ActiveEnvironment);

        if (sItemKey != m_sDocumentNameItemKey)
        {
            if (this.Connected() == false) return string.Empty;

            m_sDocumentNameValue = Server.GetDocumentTitle(sItemKey);
            m_sDocumentNameItemKey = sItemKey;
        }

        // Runs for cached and fresh titles alike, but is skipped when Connected fails for a new
        // key.
        FileChecksum.SetDocumentName(sOdmaKey, m_sDocumentNameValue);

        return m_sDocumentNameValue;
    }

    /// <summary>
    /// 0 is returned when not connected and when the server call throws; the exception is only
    /// traced.
    /// </summary>
    public int MayCheckInOutItem(string sDocKey)
    {
        int iMayCheckInOutItem = 0;
        if (Connected() == false) return iMayCheckInOutItem;

        try
        {
            iMayCheckInOutItem = Server.MayCheckInOutItem(sDocKey);
        }
        catch (System.Exception e)
        {
            Trace.WriteLine(e);
        }
        return iMayCheckInOutItem;
    }

    public void CheckOutDocument(string sDocKey)
    {
        if (Connected() == false) return;
        Server.UpdateCheckInOutStatus(sDocKey, true);
    }

    public string GetAuthor(string sOdmaKey)
    {
        if (Connected() == false) return string.Empty;

        string sItemKey = null;

        sItemKey = Common.Odma2Dorneno(sOdmaKey,
                                             Common.ActiveEnvironment);

        return Server.GetAuthor(sItemKey);
    }

    public void CheckInDocument(string sDocKey)
    {
        if (Connected() == false) return;
        Server.UpdateCheckInOutStatus(sDocKey, false);
    }

    /// <summary>
    /// Makes no Connected check. Any failure, including malformed XML, is traced, and a newly
    /// constructed settings object is returned.
    /// </summary>
    public JoinNowRegistryData GetUpdatedPersonalSettings()
    {
        JoinNowRegistryData oPersonalRegSettings = new JoinNowRegistryData();

        try
        {
            string sResult = Server.GetUpdatedPersonalSettings();

            System.Xml.Serialization.XmlSerializer serializer =
                  new System.Xml.Serialization.XmlSerializer(oPersonalRegSettings.GetType());

            oPersonalRegSettings =
                (JoinNowRegistryData)serializer.Deserialize(new System.IO.StringReader(sResult));
        }
        catch (Exception ex)
        {
            Trace.WriteLine(ex);
        }

        return oPersonalRegSettings;
    }

    public void UpdateUserProperty(string sPropertyName, string sPropertyValue)
    {
        Server.UpdateUserProperty(sPropertyName, sPropertyValue);
    }

    public void SetAddressesAndMetaData(string sAddresses, string sMetadata, string sId)
    {
        Server.SetAddressesAndMetaDataAsync(sAddresses, sMetadata, sId);
    }

    internal bool UseSingleLogon(string sDomain)
    {
        if (Connected() == false) return false;

        return Server.UseSingleLogon(sDomain);
    }

    public bool UseADFS
    {
        get
        {
            if (Connected() == false) return false;

            return Server.GetOption("UseAdfs");
        }
    }

    internal bool GetOption(string sOption)
    {
        return Connected() && Server.GetOption(sOption);
    }

    /// <summary>
    /// Returns true when not connected, and otherwise the server option.
    /// </summary>
    internal bool TruncateUserNamesForSingleLogon
    {
        get
        {
            return !Connected() || Server.GetOption("TRUNCATEUSERNAMESFORSINGLELOGON");
        }
    }

    internal bool ReverseFromToEmailAddress
    {
        get
        {
            if (m_iReverseFromToEmailAddress < 0)
            {
                if (Server.GetOption("ReverseFromToEmailAddress"))
                    m_iReverseFromToEmailAddress = 1;
                else
                    m_iReverseFromToEmailAddress = 0;
            }

            return m_iReverseFromToEmailAddress == 1;
        }
    }

    /// <summary>
    /// Asks the server on every read. The field is overwritten each time rather than used as a
    /// cache.
    /// </summary>
    internal bool UseClientMerge
    {
        get
        {
            if (Server.GetOption("UseClientMerge"))
                m_iClientMerge = 1;
            else
                m_iClientMerge = 0;

            return m_iClientMerge == 1;
        }
    }

    /// <summary>
    /// Caches only after a successful Connected check. Before that, reads return false and try
    /// again next time.
    /// </summary>
    internal bool DisableLocalTableCaching
    {
        get
        {
            if (m_iDisableLocalTableCaching < 0)
            {
                if (Connected(true))
                {
                    if (Server.GetOption("DISABLELOCALTABLECACHING"))
                        m_iDisableLocalTableCaching = 1;
                    else
                        m_iDisableLocalTableCaching = 0;
                }
            }

            return m_iDisableLocalTableCaching == 1;
        }
    }

    /// <summary>
    /// False when not connected or when the server call throws.
    /// </summary>
    public bool LinkLibraryDisabled // LINKLIBRARY DISABLE
    {
        get
        {
            if (Connected(false) == false) return false;

            try
            {
                return Server.LinkLibraryDisabled();
            }
            catch (System.Exception e)
            {
                Trace.WriteLine(e);
            }

            return false;
        }
    }

    public DataSet GetBooks(string sParentKey, string sItemTypeKey, string sNeededRights)
    {
        if (Connected(false) == false) return null;

        return Server.GetBooks(sParentKey, sItemTypeKey, sNeededRights);
    }

    public string GetDocumentBooks(string sNeededRights)
    {
        if (Connected(false) == false) return string.Empty;

        return Server.GetDocumentBooks(sNeededRights);
    }

    public string GetContacts(string sAddressKey)
    {
        if (Connected(false) == false) return string.Empty;

        return Server.GetContacts(sAddressKey);
    }

    public string GetParentDocument(string sItemKey)
    {
        string sItemParent = null;
        if (Connected(false) == false) return string.Empty;
        try
        {
            sItemParent = Server.GetItemParent(sItemKey);
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
            sItemParent = string.Empty;
        }
        return sItemParent;
    }

    public string GetMark(string sBlobKey)
    {
        if (Connected(false) == false) return string.Empty;

        string sResultPath = null;
        try
        {
            sResultPath = Server.GetMark(sBlobKey);
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
            sResultPath = string.Empty;
        }
        return sResultPath;
    }

    public string GetBarcode(string sItemKey)
    {
        if (Connected(false) == false) return string.Empty;

        string sBarcode = null;
        try
        {
            sBarcode = Server.GetBarcode(sItemKey);
        }
        catch (System.Exception ex)
        {
            System.Diagnostics.Trace.WriteLine(ex);
            sBarcode = string.Empty;
        }
        return sBarcode;
    }

    public DataSet GetListItems(string sFields, string sFilter, string sProcessName, bool bIsSaveForm)
    {
        if (Connected(false) == false) return null;

        return CorrectDataSet(Server.GetListItems(sFields, sFilter, sProcessName, bIsSaveForm));
    }

    /// <summary>
    /// A null dataset throws on the Tables access and is handled by the catch below, as a timeout
    /// is.
    /// </summary>
    private DataSet CorrectDataSet(DataSet dsList)
    {
        //Add case if there are no items returned from the server

        // if an item is not correctly located on the hjb-connector, no tables are returned
        // when dealing with multi-document window, this will lead to error messages causing the multi-document editor 
        // to close all items
        // added a check for the existence of tables

        try
        {
            // Only the first table has its server dates converted.
            if (dsList.Tables != null && dsList.Tables.Count > 0)
            {
                Common.ConvertServerDateInDataTable(dsList.Tables[0]);
            }
            else
            {
                // An empty DataSet named "ITEM" stands in for a reply with no tables, so callers
                // always get a non-null result.
                dsList = new DataSet("ITEM");
            }
        }
        catch (System.Exception e)
        {
            //Trace Exception            
            Trace.WriteLine(e);

            //Ths error could be due to a time-out            
            MessageBox.Show(Common.LoadString("timeout"), "JOIN Now",
                             MessageBoxButtons.OK, MessageBoxIcon.Warning);
            // A message box warns the user of a likely timeout before the empty "ITEM" dataset is
            // returned.
            dsList = new DataSet("ITEM");
        }
        return dsList;
    }

    /// <summary>
    /// Behaves the same as SearchDocuments: empty string when not connected or when the server call
    /// throws.
    /// </summary>
    public string SearchDocumentsCompletedEventArgs(string sBookType, string sBookKey, string sQuery, long lMaxResults)
    {
        if (Connected() == false) return string.Empty;

        try
        {
            return Server.SearchDocuments(sBookType, sBookKey, sQuery, lMaxResults);
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
        }
        return string.Empty;
    }

    public string GetItemXml(string sItemKey, string sItemType, bool bIncludeChildren)
    {
        if (Connected() == false) return string.Empty;

        try
        {
            return Server.GetItemXml(sItemKey, sItemType, bIncludeChildren);
        }
        catch (System.Exception e)
        {
            Trace.WriteLine(e);
        }
        return string.Empty;
    }

    public string GetBlobItems(string sDocumentKey, string sProcessName)
    {
        if (Connected() == false) return string.Empty;
        return Server.GetBlobItems(sDocumentKey, sProcessName);
    }

    public DataSet GetItemProfile(string sBookKey, bool bListView, bool bFormView)
    {
        if (Connected() == false) return null;

        return Server.GetItemProfile(sBookKey, bListView, bFormView);
    }

    /// <summary>
    /// Loads a lookup table. Top-level requests with no search text use an XML cache file in the
    /// temp folder, kept valid by the file's last-write time. Other requests always go to the
    /// server. In both paths the hierarchy or in-book load falls back to the plain LoadTable on any
    /// exception.
    /// </summary>
    public DataSet GetTable(string sTableKey, string sTableChildType, string sText, bool bLargeTable, int iTableLevel,
                            Hashtable htPrevValues, string sParentKey, bool bFindFromHierarchy)
    {
        if (Connected() == false) return null;

        // sctir 68827
        // ophalen nestedtable null bij nieuw aangemaakte map -> omzetten in string.empty
        if (sParentKey == null)
        {
            sParentKey = string.Empty;
        }

        string sConcatedValues = string.Empty;
        // Builds "level=value" pairs, joined by "|", for levels 0 to iTableLevel-2 present in
        // htPrevValues. For level 3 with {0:"A", 1:"B"} the result is "0=A|1=B". Keys must be
        // boxed ints to match.
        if ((iTableLevel > 0) && htPrevValues != null)
        {
            int i;
            for (i = 0; i < iTableLevel - 1; i++)
            {
                if (htPrevValues.ContainsKey(i))
                {
                    if (sConcatedValues.Length > 0)
                        sConcatedValues += "|";

                    sConcatedValues = string.Format("{0}{1}={2}", sConcatedValues, i, htPrevValues[i]);
                }
            }
        }

        DataSet dsReturn;
        // Only the top-level lookup with empty text is cached. Level 0 also means sConcatedValues
        // is empty here.
        if (sText == "" && iTableLevel == 0)
        {
            try
            {
                string sFilename;
                // The USERMENU cache file is keyed by parent key only. Other tables are keyed by
                // user, table and child type, for example DD_<user>_<table>_<child>.xml.
                if (sTableKey == "USERMENU")
                {
                    sFilename = Path.Combine(Common.ActiveEnvironment.DornenoConfig(JoinNow.RegSettingKey.TempPath),
                                               string.Format("DD_{0}_{1}.xml", "USERMENU", sParentKey));
                }
                else
                {
                    sFilename = Path.Combine(Common.ActiveEnvironment.DornenoConfig(JoinNow.RegSettingKey.TempPath),
                                               string.Format("DD_{0}_{1}_{2}.xml", User, sTableKey, sTableChildType));
                }
                // The server timestamp is fetched before the file check, so even a cache hit costs
                // one server call.
                string sTimestamp = Server.GetItemTimeStamp(sTableKey);

                // The cache is valid only when the file's last-write time, converted to a
                // timestamp, equals the server timestamp exactly.
                if (File.Exists(sFilename) && Common.Date2Timestamp(File.GetLastWriteTime(sFilename)) == sTimestamp)
                {
                    return Common.GetDataSetFromXML(sFilename);
                }
                else
                {
                    try
                    {
                        if (bFindFromHierarchy)
                        {
                            dsReturn = Server.LoadTableInBooksHierarchy(sTableKey, sTableChildType, sText, bLargeTable,
                                                          iTableLevel, sConcatedValues, sParentKey, true);
                        }
                        else
                        {
                            dsReturn = Server.LoadTableInBook(sTableKey, sTableChildType, sText, bLargeTable,
                                                           iTableLevel, sConcatedValues, sParentKey);
                        }
                    }
                    catch
                    {
                        // Any exception from the hierarchy or in-book load triggers this plain
                        // load. An exception here propagates to the outer catch.
                        dsReturn = Server.LoadTable(sTableKey, sTableChildType, sText, bLargeTable,
                                                       iTableLevel, sConcatedValues);
                    }

                    // remove temporary folders from list
                    if ((dsReturn != null) && (sTableChildType == "FOLDERTAB"))
                    {
                        // Marks the first row of the first table as deleted for FOLDERTAB lists.
                        // An empty table would throw here.
                        dsReturn.Tables[0].Rows[0].Delete();
                    }

                    // Skipped when caching is disabled. The file's last-write time is then set to
                    // the server timestamp so the next check at the top of this branch matches.
                    if ((dsReturn != null) && (DisableLocalTableCaching == false))
                    {
                        dsReturn.WriteXml(sFilename);
                        DateTime dDate = Common.Timestamp2Date(sTimestamp);
                        File.SetLastWriteTime(sFilename, dDate);
                    }
                    return dsReturn;
                }
            }
            catch (System.Exception e)
            {
                Trace.WriteLine(e);
                // Shows the raw exception message to the user. The method then falls through and
                // returns null.
                MessageBox.Show(e.Message);
            }
        }
        else
        {
            try
            {
                if (bFindFromHierarchy)
                {
                    dsReturn = Server.LoadTableInBooksHierarchy(sTableKey, sTableChildType, sText, bLargeTable,
                                                  iTableLevel, sConcatedValues, sParentKey, true);
                }
                else
                {
                    dsReturn = Server.LoadTableInBook(sTableKey, sTableChildType, sText, bLargeTable,
                                                   iTableLevel, sConcatedValues, sParentKey);
                }
            }
            catch
            {
                dsReturn = Server.LoadTable(sTableKey, sTableChildType, sText, bLargeTable,
                                               iTableLevel, sConcatedValues);
            }

            // remove temporary folders from list
            if ((dsReturn != null) && (sTableChildType == "FOLDERTAB"))
            {
                dsReturn.Tables[0].Rows[0].Delete();
            }

            return dsReturn;
        }
        return null;
    }

    /// <summary>
    /// Assumes the addressee is alive when not connected, and asks the server only when connected.
    /// </summary>
    public bool AddresseeIsAlive(string sAddressItemKey)
    {
        bool bAddresseeIsAlive = true;
        if (Connected(false))
        {
            bAddresseeIsAlive = Server.AddresseeIsAlive(sAddressItemKey);
        }
        return bAddresseeIsAlive;
    }

    public string SearchDocuments(string sBookType, string sBookKey, string sQuery, long lMaxResults)
    {
        if (Connected(false) == false) return string.Empty;

        try
        {
            return Server.SearchDocuments(sBookType, sBookKey, sQuery, lMaxResults);
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
        }
        return string.Empty;
    }

    /// <summary>
    /// Built from the current environment's server location, not this instance's environment. It
    /// returns null if reading that setting throws.
    /// </summary>
    public string XslTransformUrl()
    {
        try
        {
            return Common.CurrentEnvironment.DornenoConfig(JoinNow.RegSettingKey.ServerLocation) + "/DornenoOfficeTransform.xslt";
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
        }
        return null;
    }

    public string XslTransformFolderUrl()
    {
        try
        {
            return Common.CurrentEnvironment.DornenoConfig(JoinNow.RegSettingKey.ServerLocation) + "/NModelProjectsTransform.xslt";
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
        }
        return null;
    }

    public string GetRelItemFieldValues(string sRelItemTypeKey, string sRelItemKey, string sDocumentBookKey)
    {
        //This occurs if user is not connected to gateway and requests a file to be merged
        //An Alternative would be to call this function twice: once without this check and then
        //after prompting for password again, to be able to merge...
        if (Connected(false) == false) return string.Empty;
        return Server.GetRelItemFieldValues(sRelItemTypeKey, sRelItemKey, sDocumentBookKey);
    }


    /// <summary>
    /// Tries the folder-tab variant first. On any exception it falls back to the three-argument
    /// lookup, which ignores sFolderTabValue.
    /// </summary>
    public string GetRelItemFieldValues(string sRelItemTypeKey, string sRelItemKey, string sDocumentBookKey, string sFolderTabValue)
    {
        if (Connected(false) == false) return string.Empty;

        try
        {
            return Server.GetRelItemFieldValuesWithFolderTab(sRelItemTypeKey, sRelItemKey, sDocumentBookKey, sFolderTabValue);
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
        }

        return GetRelItemFieldValues(sRelItemTypeKey, sRelItemKey, sDocumentBookKey);
    }

    public string GetRelItemFieldValues(string sRelItemTypeKey, string sRelItemKey,
                    string sDocumentBookKey, string sFolderTabValue, string sTableBookKey)
    {
        if (Connected(false) == false) return string.Empty;

        try
        {
            // A key found anywhere in the list, including position 0, uses the external lookup. A key that is
            // not present falls back to the plain lookup. The & operator evaluates both sides.
            if (ExternalBookList.Length > 0 & !string.IsNullOrEmpty(sTableBookKey)
                & ExternalBookList.IndexOf(sTableBookKey) >= 0)
            {
                // IndexOf is a substring search, so a key contained inside a longer listed key
                // also selects this external lookup.
                return Server.GetExternalRelItemFieldValues
                (sRelItemTypeKey, sRelItemKey,
                sDocumentBookKey, sFolderTabValue, sTableBookKey);
            }
            else
            {
                return GetRelItemFieldValues(sRelItemTypeKey, sRelItemKey, sDocumentBookKey);
            }
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
        }
        // Reached after an exception in either branch, so the plain lookup is retried.
        return GetRelItemFieldValues(sRelItemTypeKey, sRelItemKey, sDocumentBookKey);
    }

    /// <summary>
    /// Fetched once and cached. When not connected it returns an empty string without caching, and
    /// a server error caches an empty string.
    /// </summary>
    public string ExternalBookList
    {
        get
        {
            if (Connected(false) == false) return string.Empty;
            try
            {
                if (m_sExternalBookList == null)
                {
                    m_sExternalBookList = Server.GetExternalBookList();
                }
            }
            catch (System.Exception ex)
            {
                Trace.WriteLine(ex);
                this.m_sExternalBookList = string.Empty;
            }
            return m_sExternalBookList;
        }
    }

    public void UpdateFile(string sItemKey, string sXml)
    {
        if (Connected(false) == false) return;
        try
        {
            Server.UpdateItems(sItemKey, sXml);
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
        }
    }

    public string[] GetRelatedItemKeys(string sItemKey, string sItemTypeKey)
    {
        if (Connected(false) == false) return null;

        return Server.GetRelatedItemKeys(sItemKey, sItemTypeKey);
    }

    /// <summary>
    /// Returns 0 when not connected or on any error. The error itself is only traced.
    /// </summary>
    public long GetFileSize(string sBlobKey)
    {
        long lStreamLength = 0;
        try
        {
            if (Connected() == false) return lStreamLength;

            if (Server.CookieContainer != null)
            {
                // Traces the cookies the shared jar would send to the service URL, which helps
                // trace session problems.
                Trace.WriteLine("CookieHeader: " + Server.CookieContainer.GetCookieHeader(new Uri(Server.Url)));
            }
            lStreamLength = Server.GetFileSize(sBlobKey);
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
        }

        return lStreamLength;
    }

    /// <summary>
    /// Null when not connected or when the server call throws.
    /// </summary>
    public string GetWebDavUrl(string sBlobKey, string sFileName)
    {
        string sEncodedUrl = null;
        try
        {
            if (Connected())
            {
                sEncodedUrl = Server.GetWebDavUrl(sBlobKey, sFileName);
            }
        }
        catch (System.Exception ex)
        {
            Trace.WriteLine(ex);
        }
        return sEncodedUrl;
    }
}
