/*
 * Moves one stored document between a document server and a local temp folder, and carries out
 * lock, property and subject calls for it. The constructor turns an ODMA key into the server's
 * file key and works out the local FilePath from a temp folder plus the server-reported extension.
 * DownloadFile and UploadFile use the ServerConn held in Server. Each picks one of two transports
 * depending on whether the server supports streaming: HTTP streaming through DDCStream.axd with
 * the transfer details sent as headers, or a compressed file moved through a static URL or sent in
 * block-sized parts. Uploads are serialized across processes by a timestamp marker in the user
 * settings, and UploadFile tears the connection down when it finishes.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;
using System.Windows.Forms;
using System.Xml;
using JoinNow.Entities;

public class JoinNowFileTransfer
{
    /// <summary>
    /// Raised just before the server upload starts, with the path of the file actually sent: either
    /// the temp copy or, if copying failed, FilePath itself.
    /// </summary>
    public event BeforeFileUpload OnBeforeFileUploaded;

    public delegate void BeforeFileUpload(JoinNowFileTransfer sender, string sFileToBeUploaded);

    /// <summary>
    /// Raised once at the end of every UploadFile(bool) call; bFailedUpload is true only when the
    /// user cancelled a retry or an exception hit before any attempt succeeded.
    /// </summary>
    public event AfterFileUpload OnAfterFileUpload;

    public delegate void AfterFileUpload(JoinNowFileTransfer sender, string sFileKey, bool bFailedUpload);
    /// <summary>
    /// Local working copy; download writes here and upload reads from here, and
    /// UploadFileInternally, DeleteFile and MoveFile may reassign it.
    /// </summary>
    public string FilePath;
    internal string FileKey;
    private ServerConn Server;
    /// <summary>
    /// Passed to Server.EndFileUpload on the non-streaming upload path.
    /// </summary>
    public bool CreateVersion;
    public bool Connected;
    /// <summary>
    /// A struct field; GetFileInfo fills its members in place through this field.
    /// </summary>
    public DecosAttributes Properties;
    private JoinNowEnvironment Environment;
    private bool m_bActiveInShellIntegration = false;
    public bool ActiveInShellIntegration
    {
        get
        {
            return this.m_bActiveInShellIntegration;
        }
        set
        {
            this.m_bActiveInShellIntegration = value;
        }
    }

    public const int DefaultBlockSize = 524288; // changed from 25600 to 524288
    public const int OldDefaultBlockSize = 25600;

    public string Template = string.Empty;
    public bool KillThread = true;
    private string m_sTempPath = string.Empty;



    /// <summary>
    /// Environment must be assigned before GetJoinNowTempPath, because that method reads the field
    /// rather than its parameter for the config lookup. Any exception is traced and swallowed, so
    /// the object can come back partly set up, with FilePath or Server unset.
    /// </summary>
    public JoinNowFileTransfer(string sOdmaKey, bool bServerConnectionNeeded, string sUser, JoinNowEnvironment oEnvironment)
    {
        try
        {
            string sExtension = null;

            Environment = oEnvironment;
            m_sTempPath = GetJoinNowTempPath(oEnvironment);
            FileKey = JoinNow.Common.Odma2Dorneno(sOdmaKey, oEnvironment);
            if (bServerConnectionNeeded)
            {
                Server = Environment.NewServerConnection(sUser);
                Connected = Server.Connected(true);
            }

            // Any exception from the extension lookup falls back to ".DOC", so FilePath always
            // gets some extension once this point is reached.
            try
            {
                sExtension = Server.GetExtension(FileKey);
            }
            catch
            {
                sExtension = ".DOC";
                // something went horribly wrong.. this file was selected for some reason that we cant name,
                // it really doesnot exist yet!!!! so lets name it ".doc"
            }

            // Only the last path segment of the file key is used. For example, temp folder
            // C:\T\env and key "a\b\123" with extension ".DOCX" give C:\T\env\123.DOCX.
            FilePath = Path.Combine(m_sTempPath, Path.GetFileName(FileKey) + sExtension);
            Template = string.Empty;
        }
        catch (Exception exc)
        {
            System.Diagnostics.Trace.WriteLine(exc);
        }
    }

    /// <summary>
    /// Uses the configured TempPath when it is set, and otherwise the system temp folder plus the
    /// environment key. A failure to create the folder is only traced, so the returned path may not
    /// exist.
    /// </summary>
    private string GetJoinNowTempPath(JoinNowEnvironment oEnvironment)
    {
        string sJoinNowTempPath = Environment.DornenoConfig(JoinNow.RegSettingKey.TempPath, string.Empty);
        if (sJoinNowTempPath.Length == 0)
        {
            sJoinNowTempPath = Path.Combine(Path.GetTempPath(), oEnvironment.EnvironmentKey);
        }
        if (sJoinNowTempPath.Length > 0)
        {
            try
            {
                if (!Directory.Exists(sJoinNowTempPath))
                {
                    Directory.CreateDirectory(sJoinNowTempPath);
                }
            }
            catch (Exception exc)
            {
                System.Diagnostics.Trace.WriteLine("Temp directory [" + sJoinNowTempPath + "] creation failed !!");
                System.Diagnostics.Trace.WriteLine(exc);
            }
        }
        return sJoinNowTempPath;
    }

    /// <summary>
    /// Returns only the raw configured value, which is empty when unset; the constructor's fallback
    /// to the system temp folder is not applied here.
    /// </summary>
    public string TempPath()
    {
        return Environment.DornenoConfig(JoinNow.RegSettingKey.TempPath, string.Empty);
    }

    /// <summary>
    /// The server builds the merge result under this object's FileKey, so the following
    /// DownloadFile fetches that result into FilePath.
    /// </summary>
    public void GetRTFMergeFile(string sItemKey, string sTemplate)
    {

        Server.MergeRTFFile(sItemKey, FileKey, sTemplate);
        DownloadFile();
    }

    /// <summary>
    /// Returns a JoinNow.Shell.TransferStatus value as an int: Success, FileAlreadyOpen when the
    /// old local copy can't be removed, or DownloadError for a missing URL, a failed transfer or
    /// any exception.
    /// </summary>
    public int DownloadFile()
    {

        int iResult = (int)JoinNow.Shell.TransferStatus.DownloadError;
        try
        {
            // When streaming, the string from GetDownloadUrl is a '|'-separated key=value list
            // that becomes request headers. Otherwise it is a relative file name that is joined
            // onto Server.DownloadUrl.
            bool bStreamingFileTransfer = Server.StreamingSupported();
            string sDdcInfo = GetDownloadUrl();
            if (string.IsNullOrEmpty(sDdcInfo))
            {
                return (int)JoinNow.Shell.TransferStatus.DownloadError;
            }

            //Delete file that we want to download, in case it already exists. If the file is open, display error message.
            string sTempFile = System.IO.DornenoTempFile.GetTempFileName(m_sTempPath);
            // The old copy must be gone before transfer, because StreamFileFromServer opens
            // FilePath in Append mode and would otherwise add to existing content.
            if (!DeleteExistingFile())
            {
                Interaction.MsgBox(JoinNow.Common.LoadString("filealreadyopened", JoinNow.Common.LoadReg("LastLanguage", "nl")).Replace("%1", this.FilePath), MsgBoxStyle.Exclamation, "JOIN Now");
                return (int)JoinNow.Shell.TransferStatus.FileAlreadyOpen;
            }
            if (bStreamingFileTransfer)
            {
                if (!StreamFileFromServer(sDdcInfo))
                {
                    return (int)JoinNow.Shell.TransferStatus.DownloadError;
                }
            }
            else
            {
                sDdcInfo = JoinNow.Common.AssembleURL(Server.DownloadUrl, sDdcInfo);
                if (!DownloadFromStaticFile(sDdcInfo))
                {
                    return (int)JoinNow.Shell.TransferStatus.DownloadError;
                }
            }

            // Merge and template results are left writable; other documents are marked read-only
            // locally when the server reports them so.
            if (!FileKey.StartsWith("MERGEFILE_") && !FileKey.StartsWith("TEMPLATE_"))
            {
                if (Server.IsReadOnly(FileKey))
                {
                    File.SetAttributes(FilePath, FileAttributes.ReadOnly);
                }
            }

            iResult = (int)JoinNow.Shell.TransferStatus.Success;
        }
        catch (Exception exc)
        {
            JoinNow.Common.LogError(exc, "DownloadFile");
        }
        return iResult;
    }

    /// <summary>
    /// Builds a client carrying the DDC headers, adds the shared ServerConn cookies for the stream
    /// handler URL, then appends the response body to FilePath. Returns false, after tracing, on
    /// any exception, including a null client from GetStreamingWebClient when the info string
    /// parses to nothing.
    /// </summary>
    private bool StreamFileFromServer(string sDDCInfo)
    {
        string sPath = string.Empty;
        try
        {
            // moved to ExtendedWebClient to handle Expect.Continue header
            using (WebClient request = GetStreamingWebClient(sDDCInfo))
            {
                sPath = JoinNow.Common.AssembleURL(Environment.DornenoWebLocation, "DDCStream.axd");

                string cookieHeader = ServerConn.CookieJar.GetCookieHeader(new Uri(sPath));
                Trace.WriteLine(string.Format("CookieHeader: {0} characters", cookieHeader == null ? 0 : cookieHeader.Length));
                request.Headers.Add(HttpRequestHeader.Cookie, cookieHeader);

                using (Stream responseStream = request.OpenRead(sPath))
                using (var outStr = new FileStream(FilePath, FileMode.Append, FileAccess.Write, FileShare.None))
                {
                    CopyStream(responseStream, outStr);

                    return true;
                }
            }
        }
        catch (Exception exc)
        {
            Trace.WriteLine("Exception while streaming from " + sPath);
            Trace.WriteLine(exc);
        }

        return false;
    }

    /// <summary>
    /// Mirror of StreamFileFromServer: POSTs the local file's bytes to the same handler. The file's
    /// length is passed on so ExtendedWebClient can send it as Content-Length without buffering the
    /// body.
    /// </summary>
    private bool StreamFileToServer(string sDDCInfo, string sFileOnClient)
    {
        string sPath = string.Empty;
        try
        {
            // moved to ExtendedWebClient to handle Expect.Continue header
            using (WebClient request = GetStreamingWebClient(sDDCInfo, new FileInfo(sFileOnClient).Length))
            {
                sPath = JoinNow.Common.AssembleURL(Environment.DornenoWebLocation, "DDCStream.axd");

                string cookieHeader = ServerConn.CookieJar.GetCookieHeader(new Uri(sPath));
                Trace.WriteLine(string.Format("CookieHeader: {0} characters", cookieHeader == null ? 0 : cookieHeader.Length));
                request.Headers.Add(HttpRequestHeader.Cookie, cookieHeader);

                using (Stream fileStream = request.OpenWrite(sPath, "POST"))
                using (var inStr = new FileStream(sFileOnClient, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    // The source is opened with FileShare.ReadWrite, so the copy can proceed while
                    // another program still has the file open for writing.
                    CopyStream(inStr, fileStream);

                    return true;
                }
            }
        }
        catch (Exception exc)
        {
            Trace.WriteLine("Exception while streaming to " + sPath);
            Trace.WriteLine(exc);
        }

        return false;
    }

    /// <summary>
    /// Returns null when the info string yields no key=value pairs. A positive length selects
    /// ExtendedWebClient, while a length of 0 (the download case or an empty file) uses a plain
    /// WebClient.
    /// </summary>
    private WebClient GetStreamingWebClient(string sDDCInfo, long lContentLength = 0)
    {
        Dictionary<string, string> dicDdcInfo = ParseDdcContent(sDDCInfo);
        if (dicDdcInfo == null || dicDdcInfo.Count == 0)
        {
            return null;
        }

        WebClient wbClient;
        if (lContentLength > 0)
            wbClient = new ExtendedWebClient(lContentLength);
        else
            wbClient = new WebClient();
        AddDdcHeaders(wbClient, dicDdcInfo);

        return wbClient;
    }

    /// <summary>
    /// Splits on '|' and then on the first '=' only, so "id1=7|path=a=b|junk" gives id1 → "7" and
    /// path → "a=b". Segments without '=' are dropped, and a repeated key keeps its last value.
    /// </summary>
    private Dictionary<string, string> ParseDdcContent(string sDDCInfo)
    {
        if (string.IsNullOrEmpty(sDDCInfo))
        {
            return null;
        }

        var dicDdcInfo = new Dictionary<string, string>();
        string[] arrDdcInfo = sDDCInfo.Split('|');
        foreach (string sLine in arrDdcInfo)
        {
            string[] arrLine = sLine.Split("=".ToCharArray(), 2);
            if (arrLine.Length == 2)
            {
                dicDdcInfo[arrLine[0]] = arrLine[1];
            }
        }
        return dicDdcInfo;
    }

    /// <summary>
    /// Only these eight keys become headers; any other parsed key is ignored, and a key that is
    /// absent simply sends no header.
    /// </summary>
    private void AddDdcHeaders(WebClient wbClient, Dictionary<string, string> dicDdcInfo)
    {
        foreach (string sKey in new string[] { "id1", "id2", "id3", "id4", "path", "versionpath", "username", "item" })
        {
            AddDdcHeader(wbClient, dicDdcInfo, sKey);
        }
    }

    private void AddDdcHeader(WebClient wbClient, Dictionary<string, string> dicDdcInfo, string sKey)
    {
        if (dicDdcInfo.ContainsKey(sKey))
        {
            wbClient.Headers[sKey] = dicDdcInfo[sKey];
        }
    }

    /// <summary>
    /// Returns whether FilePath is absent afterwards; delete errors are swallowed and show up only
    /// as a false result. The read-only attribute is reset only when the attribute value equals
    /// ReadOnly exactly.
    /// </summary>
    private bool DeleteExistingFile()
    {
        if (File.Exists(FilePath))
        {
            try
            {
                if (File.GetAttributes(FilePath) == System.IO.FileAttributes.ReadOnly)
                {
                    File.SetAttributes(FilePath, FileAttributes.Normal);
                }
                File.Delete(FilePath);
            }
            catch
            {
            }
        }
        return !File.Exists(FilePath);
    }

    /// <summary>
    /// With no Template the plain file is requested; otherwise the server merges FileKey with
    /// Template. A size of -1 together with an empty URL is treated as the download limit and shown
    /// to the user, and null is returned.
    /// </summary>
    private String GetDownloadUrl()
    {
        string sDownloadUrl;
        long lSize = 0;
        if (this.Template.Equals(""))
        {
            sDownloadUrl = Server.DownloadFile(FileKey, ref lSize);
        }
        else
        {
            sDownloadUrl = Server.GetDotMergeFile(FileKey, Template, ref lSize);
        }

        Trace.WriteLine("Downloaded file : " + sDownloadUrl);
        if (lSize == -1 & string.IsNullOrEmpty(sDownloadUrl))
        {
            System.Windows.Forms.MessageBox.Show(JoinNow.Common.LoadString("DOWNLOADLIMITREACHED", JoinNow.Common.LoadReg("LastLanguage", "nl")), "JOIN Now", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return null;
        }
        return sDownloadUrl;
    }
    /// <summary>
    /// Saves the response to a temp file, unpacks it into FilePath with DornenoSec.ExtractFile, and
    /// then reports the finished download. The server is given the last URL segment, e.g. "abc.ddc"
    /// for ".../tmp/abc.ddc".
    /// </summary>
    private bool DownloadFromStaticFile(string sUrl)
    {
        try
        {
            using (WebClient
   request = new WebClient())
            {
                using (Stream responseStream = request.OpenRead(sUrl))
                {
                    string sTempFile = System.IO.DornenoTempFile.GetTempFileName();

                    using (var outStr = new FileStream(sTempFile, FileMode.Create, FileAccess.Write, FileShare.None))
                    {
                        CopyStream(responseStream, outStr);
                    }

                    // On a failed extract this returns false before the temp file is deleted and
                    // before EndFileDownload is called.
                    if (!Dorneno.DornenoSec.ExtractFile(sTempFile, FilePath))
                    {
                        return false;
                    }

                    File.Delete(sTempFile);



                }
            }

            string sTempDdcFile = sUrl.Substring(sUrl.LastIndexOf('/') + 1);
            Server.EndFileDownload(FileKey, sTempDdcFile);

            return true;
        }
        catch (Exception exc)
        {
            System.Diagnostics.Trace.WriteLine(exc);
        }

        return false;
    }

    /// <summary>
    /// Buffer size comes from the BlockSize setting, defaulting to DefaultBlockSize (524288 bytes).
    /// A non-numeric setting makes Int32.Parse throw, which each caller's catch turns into a failed
    /// transfer. Copying stops when Read returns 0.
    /// </summary>
    private void CopyStream(Stream strInput, Stream strOutput)
    {
        // changed from 25600 to new configurable parameter
        // 2019-06-07

        Byte[] buffer = new Byte[Int32.Parse(Environment.DornenoConfig(JoinNow.RegSettingKey.BlockSize, DefaultBlockSize.ToString()))];
        int iRead;

        while ((iRead = strInput.Read(buffer, 0, buffer.Length)) != 0)
        {
            strOutput.Write(buffer, 0, iRead);

        }
    }

    /// <summary>
    /// Overwrites an existing target; any failure is traced and reported as false rather than
    /// thrown.
    /// </summary>
    private bool TryCopyFile(string sFrom, string sTo)
    {
        bool bCopied = false;
        try
        {
            File.Copy(sFrom, sTo, true);
            bCopied = true;
        }
        catch (Exception ex)
        {
            Trace.Write("TryCopyFile: " + ex.Message);
            bCopied = false;
        }
        return bCopied;
    }

    public void UploadFile()
    {
        UploadFile(true);
    }

    /// <summary>
    /// Files of size 0, or missing (GetFileSize gives -1), are not uploaded, yet this still tears
    /// down Server and raises OnAfterFileUpload with failedUpload false. After any run without an
    /// exception, Server is null, so later calls needing it on this instance have nothing to use.
    /// </summary>
    public bool UploadFile(bool bShowMessageBoxOnFailure)
    {
        bool uploadSuccessful = false;
        bool failedUpload = false;
        string sMsg = string.Empty;

        long size = 0;
        try
        {
            size = GetFileSize(FilePath);
            if (size > 0)
            {
                // When the size is over the server's limit, the user is warned, no upload is
                // attempted and the result stays false.
                if (Server.UploadExceedsLimit(size))
                {
                    System.Windows.Forms.MessageBox.Show(JoinNow.Common.LoadString("UPLOADLIMITREACHED", JoinNow.Common.LoadReg("LastLanguage", "nl")), "JOIN Now", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                else
                {
                    uploadSuccessful = UploadFileInternally();
                    // Without a message box the first result stands; with one, the user is asked
                    // to retry until success or Cancel. Cancel, or an error before the upload
                    // succeeded, sets the failed flag passed to OnAfterFileUpload.
                    while (!uploadSuccessful && bShowMessageBoxOnFailure)
                    {
                        sMsg = JoinNow.Common.LoadString("ErrorUploading");
                        sMsg = sMsg.Replace("%1", Path.GetFileName(FilePath));

                        if (MessageBox.Show(JoinNow.Common.MainWindowWrapper, sMsg, "JOIN Now", MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
                        {
                            failedUpload = true;
                            break;
                        }

                        uploadSuccessful = UploadFileInternally();
                    }
                }
            }
            // Release the serverconn object
            Server.TearDown();
            Server = null;
        }
        catch (Exception exc)
        {
            // Exceptions include a failure inside a retry or the teardown itself; failedUpload is
            // set only if no attempt had succeeded yet.
            JoinNow.Common.LogError(exc, "FileTransfer.UploadFile");
            failedUpload = !uploadSuccessful;
        }

        if (OnAfterFileUpload != null)
        {
            OnAfterFileUpload(this, FileKey, failedUpload);
        }

        return uploadSuccessful;
    }

    /// <summary>
    /// Opens with FileShare.ReadWrite so a file still open in an editor can be measured. Returns -1
    /// for a missing file or on error.
    /// </summary>
    public long GetFileSize(string sFile)
    {
        try
        {
            if (System.IO.File.Exists(sFile))
            {
                FileStream fStream = new FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                long lSize = fStream.Length;
                fStream.Close();

                return lSize;
            }
        }
        catch (Exception exc)
        {
            JoinNow.Common.LogError(exc, "FileTransfer.GetFileSize");
        }
        return -1;
    }

    /// <summary>
    /// A single upload attempt. It claims the cross-process marker, copies FilePath to a temp file,
    /// asks the server for an upload target, then streams or compresses and sends in parts. The
    /// finally block always removes its temp files and the marker and calls EndUploading, whatever
    /// the outcome.
    /// </summary>
    internal bool UploadFileInternally()
    {
        string sFileOnClient = null;
        string sZipFile = null;
        bool bResult = false;
        bool bRemoveTempCopy = true;
        bool bRegistered = false;

        try
        {
            // When FilePath is missing but FilePath + ".xls" exists, FilePath is switched to it
            // for good; otherwise the attempt goes on and fails later at the copy or read.
            if (!System.IO.File.Exists(FilePath))
            {
                if (System.IO.File.Exists(FilePath + ".xls"))
                {
                    FilePath = FilePath + ".xls";
                }
                else
                {
                    System.Diagnostics.Trace.Write("UploadFileInternally: source file not found " + FilePath);
                }
            }

            sFileOnClient = System.IO.DornenoTempFile.GetTempFileName(m_sTempPath, System.IO.Path.GetExtension(FilePath));
            Trace.Write("UploadFileInternally: sFileOnClient=" + sFileOnClient);

            // When another process holds a recent marker, this can block for up to 180 × 250 ms,
            // about 45 seconds, and may return false; the attempt then ends with false and nothing
            // is sent.
            bRegistered = RegisterOrWaitForFileUpload(FileKey);
            if (bRegistered)
            {
                // Uploading a temp copy leaves FilePath free for the editing program. When the
                // copy fails, the original is sent instead and marked so the finally block does
                // not delete it.
                if (!TryCopyFile(FilePath, sFileOnClient))
                {
                    bRemoveTempCopy = false;
                    Trace.Write(String.Format("UploadFileInternally: failed to copy [{0}] to [{1}]", FilePath, sFileOnClient));
                    sFileOnClient = FilePath;
                }

                if (OnBeforeFileUploaded != null)
                {
                    OnBeforeFileUploaded(this, sFileOnClient);
                }

                // The returned value is used as the DDC header list when streaming and as the
                // server-side file name for the part-wise upload.
                string sFileOnServer = Server.StartFileUpload(FileKey);

                if (Server.StreamingSupported())
                {
                    bResult = StreamFileToServer(sFileOnServer, sFileOnClient);
                }
                else
                {
                    // compress the doc/rtf into a ZipFile
                    sZipFile = System.IO.DornenoTempFile.GetTempFileName(m_sTempPath, ".ddz");
                    Trace.Write("UploadFileInternally: sCompressedFile=" + sFileOnClient);
                    // A failed compression leaves bResult false without any call to the server.
                    if (JoinNow.Common.Compress(sFileOnClient, sZipFile))
                    {
                        bResult = UploadFileToServer(sFileOnServer, sZipFile);
                    }
                }
            }
            else
            {
                System.Diagnostics.Trace.WriteLine("Other process already uploading file");
            }


            return bResult;
        }

        catch (Exception exc)
        {
            JoinNow.Common.LogError(exc, "FileTransfer.UploadFileInternally");
            bResult = false;
            return bResult;
        }
        finally
        {
            // A non-short-circuit & is used, but with no side effects the result equals a normal
            // and.
            if (!string.IsNullOrEmpty(sFileOnClient) & bRemoveTempCopy)
            {
                System.IO.File.Delete(sFileOnClient);
            }
            if (!string.IsNullOrEmpty(sZipFile))
            {
                System.IO.File.Delete(sZipFile);
            }

            // The marker is removed after every attempt, so a retry does not wait on this
            // process's own marker.
            if (bRegistered)
            {
                UnregisterFileUpload(FileKey);
            }

            JoinNow.Common.EndUploading(FileKey);
        }
    }
    /// <summary>
    /// Reads the file in blocks of the configured size and sends each with its offset, stopping at
    /// the first part the server rejects; EndFileUpload is called only when every part succeeded.
    /// Example: a 1,200,000-byte file with 524,288-byte blocks sends offsets 0, 524,288 and
    /// 1,048,576, and the last block shrinks to 151,424 bytes. An empty file gives false with no
    /// calls.
    /// </summary>
    private bool UploadFileToServer(string sFileOnServer, string sFileOnClient)
    {
        // changed from 25600 to new configurable parameter
        // 2019-06-07
        int iBlockSize = Int32.Parse(Environment.DornenoConfig(JoinNow.RegSettingKey.BlockSize, DefaultBlockSize.ToString()));
        bool bResult = false;

        try
        {
            using (System.IO.FileStream fFileStream = new System.IO.FileStream(sFileOnClient, FileMode.Open))
            {
                bResult = fFileStream.Length > 0;
                long iFileSize = fFileStream.Length;
                long iOffset = 0;
                Byte[] bUploadBuffer = null;
                while (iOffset < iFileSize & bResult)
                {
                    if (iFileSize - iOffset < iBlockSize)
                    {
                        iBlockSize = Convert.ToInt32(iFileSize - iOffset);
                    }

                    bUploadBuffer = new byte[iBlockSize];

                    fFileStream.Read(bUploadBuffer, 0, iBlockSize);
                    bResult = Server.SetFilePart(FileKey, sFileOnServer, bUploadBuffer, iOffset);

                    iOffset = iOffset + iBlockSize;
                }
                bUploadBuffer = null;
                if (bResult)
                {
                    bResult = Server.EndFileUpload(FileKey, sFileOnServer, CreateVersion);
                }
            }
        }
        catch (Exception exc)
        {
            Trace.WriteLine(exc);
        }

        return bResult;
    }

    /// <summary>
    /// One settings value per item, so uploads of different items never wait on each other.
    /// </summary>
    private string GetFileUploadId(string sItemKey)
    {
        return string.Format("Uploading-{0}", sItemKey);
    }

    private void UnregisterFileUpload(string sItemKey)
    {
        Interaction.DeleteSetting(Environment.EnvironmentKey, "Config", GetFileUploadId(sItemKey));
    }

    /// <summary>
    /// Returns true only after writing its own start marker; the caller must remove it through
    /// UnregisterFileUpload, which here happens after every attempt.
    /// </summary>
    private bool RegisterOrWaitForFileUpload(string sItemKey)
    {
        // The marker holds DateTime.Now.Ticks from the process that registered, and is stored per
        // environment under the "Config" section.
        var sSettingKey = GetFileUploadId(sItemKey);
        string sFileUploadTime = Interaction.GetSetting(Environment.EnvironmentKey, "Config", sSettingKey, string.Empty);

        long lFileUploadTime = 0;
        int iRetryCounter = 0;

        // Waiting happens only for a marker younger than 45 seconds. The loop polls until it
        // disappears or 180 reads pass, and the value left is then parsed again; an empty value
        // fails the parse and sets lFileUploadTime to 0.
        if (long.TryParse(sFileUploadTime, out lFileUploadTime))
        {
            if (DateTime.Now - new DateTime(lFileUploadTime) < new TimeSpan(0, 0, 45))
            {
                while (!string.IsNullOrEmpty(sFileUploadTime) && iRetryCounter++ < 180)
                {
                    sFileUploadTime = Interaction.GetSetting(Environment.EnvironmentKey, "Config", sSettingKey, string.Empty);
                    if (!string.IsNullOrEmpty(sFileUploadTime))
                    {
                        // The other process is uploading the file
                        Thread.Sleep(250);
                    }
                }
                long.TryParse(sFileUploadTime, out lFileUploadTime);
            }
        }

        // Registration succeeds when no usable marker remains or the one left is older than one
        // minute. A marker between 45 and 60 seconds old, for example 50 s, is neither waited on
        // nor overwritten, so false comes back at once; one 70 s old is overwritten and true is
        // returned.
        if (lFileUploadTime == 0 || DateTime.Now - new DateTime(lFileUploadTime) > new TimeSpan(0, 1, 0))
        {
            //The other process probably crashed while uploading or we waited to long
            Interaction.SaveSetting(Environment.EnvironmentKey, "Config", sSettingKey, DateTime.Now.Ticks.ToString());
            return true;
        }

        return false;
    }

    public bool IsReadOnly()
    {
        return Server.IsReadOnly(FileKey);
    }

    public bool HasAccess()
    {
        return Server.HasAccess(FileKey);
    }


    /// <summary>
    /// Records the path in FilePathToDeleteOnExit first, then tries to clear the attributes and
    /// delete up to 50 times, 100 ms apart (about 5 seconds). A file still locked after that is
    /// left in place without any error.
    /// </summary>
    public void DeleteFile()
    {
        try
        {
            // Same ".xls" fallback as UploadFileInternally, so deletion targets the file that was
            // really saved.
            if (!System.IO.File.Exists(FilePath))
            {
                if (System.IO.File.Exists(FilePath + ".xls"))
                {
                    FilePath = FilePath + ".xls";
                }
            }

            JoinNow.Common.FilePathToDeleteOnExit = FilePath;
            for (int tel = 0; tel < 50; tel++)
            {
                try
                {
                    File.SetAttributes(FilePath, FileAttributes.Normal);
                    File.Delete(FilePath);
                    break;
                }
                catch
                {
                }
                System.Threading.Thread.Sleep(100);
            }
        }
        catch (Exception exc)
        {
            System.Diagnostics.Trace.WriteLine(exc);
        }
    }

    public void SetSubject(string sNewSubject)
    {
        Server.SetFileSubject(FileKey, sNewSubject);
    }

    /// <summary>
    /// Runs only outside OpenOffice, for an existing file whose extension is ".DOC" in any case,
    /// and only when DDConvertRtf.exe is present in the Windows folder. It blocks until the
    /// converter exits, passing FilePath as its single argument.
    /// </summary>
    public void ConvertDownloadedRtfFile()
    {
        string sDDConvertFileName = null;

        if (!JoinNow.DornenoOdmaClass.ActiveInOpenOffice)
        {
            string sFileExtension = System.IO.Path.GetExtension(this.FilePath);
            System.Windows.Forms.Application.DoEvents();
            if (Strings.UCase(sFileExtension) == ".DOC" && System.IO.File.Exists(this.FilePath))
            {
                sDDConvertFileName = System.IO.Path.Combine(System.Environment.GetEnvironmentVariable("windir"), "DDConvertRtf.exe");
                if (File.Exists(sDDConvertFileName))
                {
                    ProcessStartInfo psi = new ProcessStartInfo()
                    {
                        FileName = sDDConvertFileName,
                        Arguments = this.FilePath,
                        UseShellExecute = true,
                        ErrorDialog = false
                    };
                    Process p = Process.Start(psi);
                    p.WaitForExit();
                    // Give Word time to release pesky locks on the file
                    System.Windows.Forms.Application.DoEvents();
                }
            }
        }
    }

    /// <summary>
    /// Safe to call more than once; the null check skips work once Server has been released,
    /// including after UploadFile.
    /// </summary>
    public void TearDown()
    {
        if (Server != null)
        {
            Server.TearDown();
            Server = null;
        }
    }

    public ServerConn ServerConn
    {
        get
        {
            return Server;
        }
    }


    /// <summary>
    /// Reads stop at the first mismatching byte through short-circuit &amp;&amp;; an unreadable
    /// file is logged and reported as false.
    /// </summary>
    private bool IsZipCompressed(string sFile)
    {
        Boolean bIsZip = false;

        try
        {
            FileStream fStream = File.OpenRead(sFile);

            // zip file heading starts with the bytes 'P', 'K', 3, 4
            if (fStream.ReadByte() == 80 && fStream.ReadByte() == 75 && fStream.ReadByte() == 3 && fStream.ReadByte() == 4)
            {
                bIsZip = true;
            }

            fStream.Close();
            fStream = null;
        }
        catch (Exception exc)
        {
            JoinNow.Common.LogError(exc, "IsZipCompressed");
        }

        return bIsZip;
    }

    /// <summary>
    /// Same approach as IsZipCompressed, checking the six leading bytes in order.
    /// </summary>
    private bool IsRtfFile(string sFile)
    {
        Boolean bIsRtf = false;

        try
        {
            FileStream fStream = File.OpenRead(sFile);

            // rtf file heading starts with characters {\rtf1
            if (
            fStream.ReadByte() == 123 &&
            fStream.ReadByte() == 92 &&
            fStream.ReadByte() == 114 &&
            fStream.ReadByte() == 116 &&
            fStream.ReadByte() == 102 &&
            fStream.ReadByte() == 49
            )
            {
                bIsRtf = true;
            }

            fStream.Close();
            fStream = null;
        }
        catch (Exception exc)
        {
            JoinNow.Common.LogError(exc, "IsRtfFile");
        }

        return bIsRtf;
    }

    /// <summary>
    /// Returns an empty string when FileKey is empty or the server call throws, so callers can't
    /// tell "not locked" from "lookup failed".
    /// </summary>
    public string LockedBy
    {
        get
        {
            try
            {
                if (FileKey.Length > 0)
                {
                    return Server.FileLockedBy(this.FileKey);
                }
            }
            catch (Exception exc)
            {
                JoinNow.Common.LogError(exc, "LockedBy");
            }

            return string.Empty;
        }
    }

    /// <summary>
    /// Server exceptions are logged and turned into false.
    /// </summary>
    public bool LockFile()
    {
        try
        {
            return Server.LockFile(this.FileKey);
        }
        catch (Exception exc)
        {
            JoinNow.Common.LogError(exc, "LockFile");
        }

        return false;
    }

    /// <summary>
    /// Server exceptions are logged and turned into false; the log tag reads "LockFile".
    /// </summary>
    public bool UnlockFile()
    {
        try
        {
            return Server.UnlockFile(this.FileKey);
        }
        catch (Exception exc)
        {
            JoinNow.Common.LogError(exc, "LockFile");
        }

        return false;
    }

    /// <summary>
    /// FilePath is updated only after a successful move; on failure the error is logged and
    /// FilePath keeps the old path.
    /// </summary>
    public void MoveFile(string sTargetFilePath)
    {
        try
        {
            System.IO.File.Move(this.FilePath, sTargetFilePath);
            this.FilePath = sTargetFilePath;
        }
        catch (Exception exc)
        {
            JoinNow.Common.LogError(exc, "MoveFile");
        }
    }

    /// <summary>
    /// Fills Properties from the server's XML: the children of the document's first node are
    /// matched by name, and unknown names are ignored. LocalPath and OdmaKey are set before the
    /// server call, so they stay set even if loading the XML throws.
    /// </summary>
    public void GetFileInfo()
    {
        try
        {
            this.Properties.LocalPath = this.FilePath;
            this.Properties.OdmaKey = JoinNow.Common.Dorneno2Odma(this.FileKey, JoinNow.Common.ActiveEnvironment, string.Empty, string.Empty);

            XmlDocument oXML = new XmlDocument();
            string sDoc = null;

            sDoc = Server.GetFileProperties(this.FileKey);
            oXML.LoadXml(sDoc);

            if (oXML.FirstChild.HasChildNodes)
            {
                foreach (XmlNode oNode in oXML.FirstChild.ChildNodes)
                {
                    switch (oNode.Name)
                    {
                        case "SERVERPATH":
                            this.Properties.ServerPath = oNode.InnerText;
                            break;

                        case "AUTHOR":
                            this.Properties.Author = oNode.InnerText;
                            break;

                        case "SUBJECT":
                            this.Properties.Subject = oNode.InnerText;
                            break;

                        case "DATE":
                            this.Properties.DocumentDate = oNode.InnerText;
                            break;

                        case "URL":
                            this.Properties.Url = Environment.DornenoConfig("DornenoWebLocation", string.Empty);
                            this.Properties.Url = this.Properties.Url + "/item.aspx?i=" + oNode.InnerText;
                            break;

                        case "ITEMLOCATION":
                            this.Properties.ItemLocation = oNode.InnerText;
                            break;
                    }
                }
            }
        }
        catch (Exception exc)
        {
            System.Diagnostics.Trace.WriteLine(exc);
        }
    }

    ///<summary>
    /// WebClient that sends an explicit content length without buffering the request body
    ///</summary>
    public class ExtendedWebClient : WebClient
    {
        public long ContentLength
        {
            get;
            set;
        }
        public ExtendedWebClient(long contentLength)
        {
            this.ContentLength = contentLength;
        }
        /// <summary>
        /// With write buffering off, the bytes written must match ContentLength exactly. The read
        /// and write timeouts are 1,800,000 ms, which is 30 minutes.
        /// </summary>
        protected override WebRequest GetWebRequest(Uri uri)
        {
            var webRequest = (HttpWebRequest)base.GetWebRequest(uri);
            webRequest.AllowWriteStreamBuffering = false;
            webRequest.ContentLength = this.ContentLength;
            webRequest.Timeout = 1800000;
            webRequest.ReadWriteTimeout = 1800000;
            return webRequest;
        }
    }

    public struct DecosAttributes
    {
        public string Author;
        public string LocalPath;
        public string ServerPath;
        public string Subject;
        public string DocumentDate;
        public string OdmaKey;
        public string Url;
        public string ItemLocation;
    }
}
