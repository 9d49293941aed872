/*
 * Represents one configured environment: a description plus a key, with most settings kept in the
 * per-user Visual Basic settings store under that key in the sections "Config" and "Login". Most
 * properties read or write that store on every access. A ServerConn can be attached through
 * ServerObject, and the server-backed members use it. OfficeAddInHideJOINNowButtons and
 * GetJoinNowUrl create a temporary connection when none is attached, while ServerVersion returns
 * empty instead. The DornenoConfig overloads read Config values by name, and the parameterless
 * overload caches its results in instance fields. The static IsAccessible probes a web location
 * over HTTP, and the static constructor sets TLS 1.2 before the type is first used.
 */
using System;
using System.Linq;
using System.Diagnostics;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Net;
using System.Threading;
using System.Configuration;
using JoinNow;

/// <summary>
/// this class holds the environment configuration
/// </summary>
public class JoinNowEnvironment
{
    /// <summary>
    /// Attached connection, null until a caller sets ServerObject.
    /// </summary>
    private ServerConn m_oServerObject;
    private string m_sODMAPrefix;
    private string m_sDescription = string.Empty;
    private string m_sEnvironmentKey = string.Empty;
    private bool m_bActive;
    private bool? m_bJoinNowIsSupported;
    private User m_oUser;
    /// <summary>
    /// URL cached by GetJoinNowUrl together with m_sDomain, the domain it was built for; the URL is
    /// rebuilt only when it is empty or the domain changes.
    /// </summary>
    private string m_sJoinNowUrl;
    private string m_sDomain;
    /// <summary>
    /// Filled on the first successful ServerVersion read while a connection is attached and never
    /// cleared, so replacing ServerObject keeps the earlier server's version.
    /// </summary>
    private string m_sServerVersion;

    /// <summary>
    /// Runs once, before the type is first used. The assignment replaces the process-wide protocol
    /// set rather than adding to it, so every ServicePointManager-based request in the process,
    /// including IsAccessible's probe, is limited to TLS 1.2.
    /// </summary>
    static JoinNowEnvironment() {
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
    }

    /// <summary>
    /// Lets controls or traces that fall back on ToString show the readable description instead of
    /// the type name.
    /// </summary>
    public override string ToString()
    {
        return this.EnvironmentDescription;
    }

    /// <summary>
    /// Only stores the two values and reads nothing from the registry, so m_bActive starts false
    /// even when the stored Active value is "1".
    /// </summary>
    public JoinNowEnvironment(string sDescription, string sKey)
    {
        // initialize the class with the description and the key
        this.m_sDescription = sDescription;
        this.m_sEnvironmentKey = sKey;
    }

    public ServerConn ServerObject
    {
        get { return this.m_oServerObject; }
        set { this.m_oServerObject = value; }
    }


    public string ODMAPrefix
    {
        get {
            // The prefix is rebuilt on every read from the current EnvironmentKey with
            // "DornenoDirect" removed; the field only keeps the last value.
            this.m_sODMAPrefix = "::ODMA\\DECOSDOC" + this.EnvironmentKey.Replace("DornenoDirect", "") + "\\";
            // Example: the key "DornenoDirectTest" gives "::ODMA\DECOSDOCTest\". Replace is
            // case-sensitive, so "dornenodirect" is kept in the prefix.
            return this.m_sODMAPrefix;
        }
    }

    public bool Active
    {
        // Returns only the in-memory flag; the stored value is not read here.
        get { return this.m_bActive; }
        set {
            this.m_bActive = value;
            // Writes "1" or "0" to Config/Active at the same time as the field, so the store
            // follows every assignment.
            Interaction.SaveSetting(this.EnvironmentKey, "Config", "Active", value ? "1" : "0");
        }
    }

    public string ServerLocation
    {
        get
        {
            // GetSetting returns the given default, here an empty string, when the value was never
            // saved.
            return Interaction.GetSetting(this.EnvironmentKey, "Config", "ServerLocation", string.Empty);
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Config", "ServerLocation", value);
        }
    }

    public string DornenoWebLocation
    {
        get
        {
            // GetJoinNowUrl builds its SingleLogon.aspx address from this value.
            return Interaction.GetSetting(this.EnvironmentKey, "Config", "DornenoWebLocation", string.Empty);
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Config", "DornenoWebLocation", value);
        }
    }

    /// <summary>
    /// if JNow is supported or not
    /// if null, no information yet is available
    /// </summary>
    public Nullable<bool> JoinNowIsSupported
    {
        get { return m_bJoinNowIsSupported; }
        set { m_bJoinNowIsSupported = value; }
    }

    /// <summary>
    /// Gets a value indicating whether to hide the JOIN buttons on the Office Addin toolbar.
    /// </summary>
    /// <value>true if the buttons should hide, false otherwise.</value>
    public bool OfficeAddInHideJOINNowButtons
    {
        get
        {
            try
            {
                // Without an attached connection, a short-lived ServerConn is built with empty
                // user and language and this environment. It is not kept, so each read builds a
                // new one.
                ServerConn oServer = this.ServerObject ?? new ServerConn(false, "", "", true, this, "");
                return oServer.GetOption("OfficeAddInHideJOINNowButtons");
            }
            catch (Exception ex)
            {
                // Any failure, in construction or in GetOption, is only traced, and the property
                // then reads as false.
                Trace.Write(ex);
            }

            return false;
        }
    }

    public string MergeDoc
    {
        get
        {
            return Interaction.GetSetting(this.EnvironmentKey, "Config", "MergeDoc", "0");
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Config", "MergeDoc", value);
        }
    }

    public string Language
    {
        get
        {
            // When Login/Language is unset, the current thread culture's two-letter code is
            // returned in upper case, for example "NL" under nl-NL; this default is not saved.
            // NewServerConnection passes this value to the new connection.
            return Interaction.GetSetting(this.EnvironmentKey, "Login", "Language", Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName.ToUpper());
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Login", "Language", value);
        }
    }

    public string LastLogins
    {
        get
        {
            return Interaction.GetSetting(this.EnvironmentKey, "Login", "LastLogins", "");
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Login", "LastLogins", value);
        }
    }

    public string AutomaticLogin
    {
        get
        {
            return Interaction.GetSetting(this.EnvironmentKey, "Login", "Automatic", "");
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Login", "Automatic", value);
        }
    }

    public string OnlyAddNewItems
    {
        get
        {
            return Interaction.GetSetting(this.EnvironmentKey, "Config", "OnlyAddNewItems", "0");
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Config", "OnlyAddNewItems", value);
        }
    }

    public string QuickStart
    {
        get
        {
            return Interaction.GetSetting(this.EnvironmentKey, "Config", "QuickStart", "0");
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Config", "QuickStart", value);
        }
    }

    public string DefaultExtension
    {
        get
        {
            // Unset returns ".doc", a leading-dot extension.
            return Interaction.GetSetting(this.EnvironmentKey, "Config", "DefaultExtension", ".doc");
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Config", "DefaultExtension", value);
        }
    }

    public string UploadEmptyFiles
    {
        get
        {
            // The stored value name is "UploadEmptyFile", singular, unlike the property name;
            // callers of DornenoConfig must use that spelling.
            return Interaction.GetSetting(this.EnvironmentKey, "Config", "UploadEmptyFile", "0");
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Config", "UploadEmptyFile", value);
        }
    }

    public string WVDDocument
    {
        get
        {
            // Stored under the value name "WvdDoc".
            return Interaction.GetSetting(this.EnvironmentKey, "Config", "WvdDoc", "0");
        }
        set
        {
            Interaction.SaveSetting(this.EnvironmentKey, "Config", "WvdDoc", value);
        }
    }

    public string TimeOut
    {
        // Reads the setting through the RegSettingKey name with an empty default; the "15000"
        // default appears only in the parameterless DornenoConfig overload.
        get { return this.DornenoConfig(RegSettingKey.TimeOut, string.Empty); }
        // RegSettingKey.TimeOut.ToString() yields the member name "TimeOut", so the getter and
        // this setter address the same value.
        set { Interaction.SaveSetting(this.EnvironmentKey, "Config", "TimeOut", value); }
    }


    public bool DoNotResolveInternalEmail
    {
        // Fixed at false; no stored setting is consulted.
        get { return false; }
    }

    public bool ValidateFilesAfterUpload
    {
        // Only the exact text "1" counts as true. Unset gives the default "1" and so true, while
        // stored text such as "true" reads as false. A failed read returns empty, which also gives
        // false.
        get { return this.DornenoConfig(RegSettingKey.ValidateFilesAfterUpload, "1") == "1"; }
        set { Interaction.SaveSetting(this.EnvironmentKey, "Config", "ValidateFilesAfterUpload", value ? "1" : "0"); }
    }

    public bool AskForCheckOutFile
    {
        // Defaults to "0", so it is false until "1" is saved.
        get { return this.DornenoConfig(RegSettingKey.AskForCheckOutFile, "0") == "1"; }
        set { Interaction.SaveSetting(this.EnvironmentKey, "Config", "AskForCheckOutFile", value ? "1" : "0"); }
    }

    public bool UseJoinNowTempAsCachePath
    {
        // Defaults to "1", so it is true until "0" is saved.
        get { return this.DornenoConfig(RegSettingKey.UseJoinNowTempAsCachePath, "1") == "1"; }
        set { Interaction.SaveSetting(this.EnvironmentKey, "Config", "UseJoinNowTempAsCachePath", value ? "1" : "0"); }
    }

    /// <summary>
    /// the readable description of the environment
    /// </summary>
    public string EnvironmentDescription
    {
        get { return this.m_sDescription; }
        set { this.m_sDescription = value; }
    }

    /// <summary>
    /// the uniqe environment key to identify this environment
    /// </summary>
    public string EnvironmentKey
    {
        // Every store-backed property uses this as the application name, so changing it points all
        // reads and writes at another environment's settings. The cached fields used by the
        // parameterless DornenoConfig and GetJoinNowUrl are not reset.
        get { return this.m_sEnvironmentKey; }
        set { this.m_sEnvironmentKey = value; }
    }

    public User User
    {
        get { return this.m_oUser; }
        set { this.m_oUser = value; }
    }

    /// <summary>
    /// gets the version number of the server returned from the serverconn
    /// </summary>
    public string ServerVersion
    {
        get
        {
            try
            {
                // With no connection attached, empty is returned and nothing is cached, so a later
                // call made after ServerObject is set still queries the server.
                if (this.ServerObject != null)
                {
                    // The test is for null, not empty, so an empty version string from the server
                    // is cached and not asked for again. If GetServerVersion throws, the field
                    // stays null and the next read retries.
                    if (this.m_sServerVersion == null)
                        this.m_sServerVersion = this.ServerObject.GetServerVersion();

                    return this.m_sServerVersion;
                }
            }
            catch (System.Exception ex)
            {
                Trace.Write(ex);
            }

            return string.Empty;
        }
    }

    /// <summary>
    /// get a specific regsetting
    /// </summary>
    public string DornenoConfig(RegSettingKey rkSetting)
    {
        // Same as calling the two-argument overload with an empty default.
        return this.DornenoConfig(rkSetting, "");
    }

    /// <summary>
    /// get a specific regsetting, or return default value when setting is empty
    /// </summary>
    public string DornenoConfig(RegSettingKey rkSetting, string sDefault)
    {
        try
        {
            // A null default is turned into an empty string before it is passed to GetSetting.
            if (sDefault == null)
                sDefault = string.Empty;

            // The enum member name is the stored value name, for example
            // RegSettingKey.AskForCheckOutFile reads "AskForCheckOutFile". GetSetting returns
            // sDefault when that value does not exist.
            return Interaction.GetSetting(this.EnvironmentKey, "Config", rkSetting.ToString(), sDefault);
        }
        catch
        {
            // Any exception yields an empty string, not sDefault.
            return string.Empty;
        }
    }

    /// <summary>
    /// get a specific regsetting, or return default value when setting is empty
    /// </summary>
    public string DornenoConfig(string sSetting, string sDefault)
    {
        try
        {
            if (sDefault == null)
                sDefault = string.Empty;

            // Takes the value name as free text, so a misspelled name silently returns sDefault.
            return Interaction.GetSetting(this.EnvironmentKey, "Config", sSetting, sDefault);
        }
        catch
        {
            return string.Empty;
        }

    }

    /// <summary>
    /// Per-instance caches used only by the parameterless DornenoConfig. An empty cached string
    /// counts as not cached and is read again.
    /// </summary>
    private long m_lBlockSize;
    private string m_sDornenoWebLocation;
    private string m_sServerLocation;
    private string m_sTempPath;
    private string m_sErrorLogFile;
    private string m_sCheckOutByDefault;

    /// <summary>Returns the configuration values as saved in the registry.</summary>
    /// <returns>String containing the requested setting, or an empty string if nothing was specified</returns>
    public string DornenoConfig()
    {
        // The switch is on a local fixed to DornenoWebLocation, so only that case runs; the other
        // cases are never reached from this overload.
        RegSettingKey setting = RegSettingKey.DornenoWebLocation;
        string returnValue = string.Empty;

        switch (setting)
        {
            case RegSettingKey.BlockSize:
                {
                    if (m_lBlockSize == default(long))
                    {
                        m_lBlockSize = Convert.ToInt64("");
                    }

                    if (m_lBlockSize < 1)
                    {
                        m_lBlockSize = JoinNowFileTransfer.DefaultBlockSize;
                    }

                    returnValue = Convert.ToString(m_lBlockSize);
                    break;
                }

            case RegSettingKey.DornenoWebLocation:
                {
                    if (string.IsNullOrEmpty(m_sDornenoWebLocation))
                    {
                        // Reads the "DECOSWEB" value, not "DornenoWebLocation" as the
                        // DornenoWebLocation property does, so the two can differ. The result is
                        // cached per instance; an empty result is read again on the next call
                        // because only a non-empty value counts as cached.
                        m_sDornenoWebLocation = Interaction.GetSetting(this.EnvironmentKey, "Config", "DECOSWEB", "");
                    }

                    returnValue = m_sDornenoWebLocation;
                    break;
                }

            case RegSettingKey.ServerLocation:
                {
                    if (string.IsNullOrEmpty(m_sServerLocation))
                    {
                        m_sServerLocation = Interaction.GetSetting(this.EnvironmentKey, "Config", "SERVERLOC", "");
                    }

                    returnValue = m_sServerLocation;
                    break;
                }

            case RegSettingKey.TempPath:
                {
                    if (string.IsNullOrEmpty(m_sTempPath))
                    {
                        m_sTempPath = Interaction.GetSetting(this.EnvironmentKey, "Config", "TEMPPATH", "");

                        if (m_sTempPath.Length == 0)
                        {
                            m_sTempPath = "";
                        }

                        // Fallback order: first the configured folder, then a folder named after
                        // EnvironmentKey inside the system temp path, and finally the system temp
                        // path itself. Each step is tried only when the previous one throws.
                        if (!System.IO.Directory.Exists(m_sTempPath))
                        {
                            try
                            {
                                System.IO.Directory.CreateDirectory(m_sTempPath);
                            }
                            catch
                            {
                                try
                                {
                                    m_sTempPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), EnvironmentKey);

                                    if (!System.IO.Directory.Exists(m_sTempPath))
                                    {
                                        System.IO.Directory.CreateDirectory(m_sTempPath);
                                    }
                                }
                                catch
                                {
                                    m_sTempPath = System.IO.Path.GetTempPath();
                                }
                            }
                        }
                    }

                    returnValue = m_sTempPath;

                    break;
                }

            case RegSettingKey.ErrorLogFile:
                {
                    if (string.IsNullOrEmpty(m_sErrorLogFile))
                    {
                        m_sErrorLogFile = Interaction.GetSetting(this.EnvironmentKey, "Config", "ERRORLOGFILE", "");
                    }

                    returnValue = m_sErrorLogFile;
                    break;
                }

            case RegSettingKey.CheckOutByDefault:
                {
                    if (string.IsNullOrEmpty(m_sCheckOutByDefault))
                    {
                        // Unset gives "0".
                        m_sCheckOutByDefault = Interaction.GetSetting(this.EnvironmentKey, "Config", "CHECKOUTBYDEFAULT", "0");
                    }

                    returnValue = m_sCheckOutByDefault;
                    break;
                }

            case RegSettingKey.OutLookDoc:
                {
                    // Unlike the cases above, this value is read from the store on every call and
                    // not cached.
                    returnValue = Interaction.GetSetting(this.EnvironmentKey, "Config", "OUTLOOKDOC", "");
                    break;
                }

            case RegSettingKey.GWUseMime:
                {
                    returnValue = Interaction.GetSetting(this.EnvironmentKey, "Config", "GWUSEMIME", "1");
                    break;
                }

            case RegSettingKey.TimeOut:
                {
                    returnValue = Interaction.GetSetting(this.EnvironmentKey, "Config", "TimeOut", "15000");
                    break;
                }

        }

        return returnValue;
    }

    public string GetJoinNowUrl(string sDomain)
    {
        try
        {
            // The domain is compared ignoring case, so "CORP" followed by "corp" reuses the cached
            // URL, while any other domain or an empty cache triggers a rebuild.
            if (string.IsNullOrEmpty(this.m_sJoinNowUrl) || string.Compare(sDomain, this.m_sDomain, true) != 0 )
            {
                // Default is Single Logon Mode
                this.m_sJoinNowUrl = JoinNow.Common.AssembleURL(DornenoWebLocation, "SingleLogon.aspx");

                // Check the AppSettings for a new setting.
                string existing = System.Configuration.ConfigurationManager.AppSettings["JoinNowServerUrl"];
                // A non-empty JoinNowServerUrl app setting replaces the URL built from
                // DornenoWebLocation, but the single-logon check below still applies to it.
                if (!string.IsNullOrEmpty(existing)) {
                    this.m_sJoinNowUrl = existing;
                }


                // The temporary connection gets null as its environment here, whereas
                // OfficeAddInHideJOINNowButtons passes this.
                ServerConn oServerConn = this.ServerObject ?? new ServerConn(false, "", "", true, null, "");
                // Swaps the page when single logon is not used for this domain. The replacement is
                // case-sensitive, so a JoinNowServerUrl value without the exact text
                // "SingleLogon.aspx" stays unchanged.
                if (!oServerConn.UseSingleLogon(sDomain))
                    this.m_sJoinNowUrl = this.m_sJoinNowUrl.Replace("SingleLogon.aspx", "JoinNowStartup.aspx");

                // The domain is recorded only after a full build. After a failure, m_sDomain keeps
                // its old value, so the next call rebuilds, while m_sJoinNowUrl may already hold
                // what was assigned before the failure and is returned.
                this.m_sDomain = sDomain;
            }
        }

        catch (Exception ex)
        {
            Common.LogError(ex, "GetJoinNowUrl");
        }
        return this.m_sJoinNowUrl;
    }

    public ServerConn NewServerConnection(string sUser)
    {
        ServerConn oServerConn = null;
        try
        {
            string sClientApplicationId =  string.Empty;
            // The client application id is taken from the attached connection's header only when
            // the connection, its header and the id are all present; otherwise it stays empty.
            if (this.ServerObject != null && this.ServerObject.Header != null && !string.IsNullOrEmpty(this.ServerObject.Header.ClientApplicationId))
            {
                sClientApplicationId = this.ServerObject.Header.ClientApplicationId;
            }

            // The new connection uses the stored Language and is not assigned to ServerObject. On
            // failure the error is logged and null is returned.
            oServerConn = new ServerConn(false, sUser, this.Language, false, this, sClientApplicationId);
        }
        catch (Exception ex)
        {
            Common.LogError(ex, "New Server Connection");
        }

        return oServerConn;
    }

    public static bool IsAccessible(string sDornenoWebLocation)
    {
        // returns whether or not the oEnv.DornenoWebLocation is accessible or not
        bool isAccessible = false;

        try
        {
            if (!string.IsNullOrEmpty(sDornenoWebLocation))
            {
                // A relative value such as "server/web" fails here and returns false without a
                // request.
                if (Uri.IsWellFormedUriString(sDornenoWebLocation, UriKind.Absolute))
                {
                    var url = new Uri(Common.AssembleURL(sDornenoWebLocation, "JoinNowApp.aspx"), UriKind.Absolute); 
                    var oRequest = WebRequest.Create(url) as HttpWebRequest;
                    // added timeout to check environment
                    oRequest.Timeout = 10000;
                    using (var oResponse = oRequest.GetResponse() as HttpWebResponse)
                    {
                        // Only HTTP 200 counts as accessible. Error statuses surface as a
                        // WebException from GetResponse and go to the catch below, which also
                        // returns false.
                        isAccessible = oResponse.StatusCode == HttpStatusCode.OK;
                    }
                }
            }
        }
        catch (Exception ex)
        {
            Trace.WriteLine(ex);
            isAccessible = false;
        }
        return isAccessible;
    }
}
