using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using JoinNow.Entities;

namespace JoinNow
{

    /// <summary>
    /// Filechecksum class is supposed to replace functionality in SaveFile.frm 
    /// and allow async upload/save of files without repeating lot of code
    /// </summary>
    internal class FileChecksum
    {
        //Dictionary contains list of files that are to be uploaded i.e. Dictionary<key, Description>
        //Key is the key provided by Dorneno
        //Description is the text that is copied to client when the file transfer is taking time
        private Dictionary<string, string> m_DictFileUploadList = new Dictionary<string, string>();

        // Files whose upload or validation failed i.e. Dictionary<key, Description>
        private Dictionary<string, string> m_DictFailedFileKeys = new Dictionary<string, string>();

        /// <summary>
        /// For each file key, the document name shown in failed upload messages.
        /// </summary>
        private Dictionary<string, string> m_DictDocumentNames = new Dictionary<string, string>();

        /// <summary>
        /// Gets a Save File Response which is returned from JoinNow clients save response.
        /// </summary>
        public JoinNowSaveFileResponse SaveFileResponse
        {
            get { return m_oSaveFileResponse; }
        }

#region JoinNow AfterFileUploadEventHandler

        /// <summary>
        /// Runs on the upload thread once a transfer ends. The failure and upload dictionaries are
        /// plain Dictionary objects that can be touched from several upload threads at once.
        /// </summary>
        private void JoinNowOnAfterFileUpload(JoinNowFileTransfer sender, string sFileKey, bool bFailedUpload)
        {
            // If file upload failed, put in failure dictionary
            // and let the calling thread finish up.
            // If file upload succeeded, validate file checksum.
            // If validation failed, queue it for upload once again.
            // If validation succeeded again, then remove it from failure dictionary.

            Common.EndUploading(sFileKey);

            if (bFailedUpload)
            {
                if (!m_DictFailedFileKeys.ContainsKey(sFileKey))
                {
                    // Throws if the key was never scheduled. Every upload path adds the key to
                    // m_DictFileUploadList before it starts the transfer.
                    m_DictFailedFileKeys.Add(sFileKey, m_DictFileUploadList[sFileKey]);
                }
            }
            else if (Common.ActiveEnvironment.ValidateFilesAfterUpload)
            {
                // The size is read from the local file path the transfer object holds and is then
                // compared with what the server reports for the key.
                var iFileSize = sender.GetFileSize(sender.FilePath);
                ValidateFilesUpload(sFileKey, iFileSize);
                
            }
        }

        /// <returns>True if File was not already present in the file list dictionary for upload.</returns>
        public bool ScheduleFileUpload( string sFileKey, string sFileDescription )
        {
           // Marks the key as uploading even when it is already scheduled, so a retry shows it as
           // pending again.
           Common.StartUploading( sFileKey, sFileDescription );
            // If not has key, add checksum and trigers file upload
            if ( !m_DictFileUploadList.ContainsKey(sFileKey) )
            {
                m_DictFileUploadList.Add(sFileKey, sFileDescription); // file key and file description

                return true;
            }

            return false;
        }

        public void UploadAndValidateChecksum(string sFileKey, string sFileDescription)
        {
            try
            {
                // ScheduleFileUpload has already added the key, so the ContainsKey check below
                // never finds it missing and adds nothing.
                ScheduleFileUpload( sFileKey, sFileDescription );
                // If not has key, add checksum and trigers file upload
                if (!m_DictFileUploadList.ContainsKey(sFileKey))
                {
                    m_DictFileUploadList.Add(sFileKey, sFileDescription); // file key and file description
                }

                // A new transfer object is created for every call, including the retry from
                // ValidateFilesUpload, and the handler is attached to that new object.
                JoinNowFileTransfer ft = new JoinNowFileTransfer(sFileKey, true, Common.CurrentUser, Common.ActiveEnvironment);
                
                if (!ft.Connected)
                {
                    ft.TearDown();
                }
                ft.CreateVersion = true;

                // Get call back after file gets uploaded 
                // so that we can check for file upload failure
                ft.OnAfterFileUpload += new JoinNowFileTransfer.AfterFileUpload(JoinNowOnAfterFileUpload);

                // Docunent file upload method
                ft.UploadFile(true);
            }

            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
                m_DictFailedFileKeys[sFileKey] = sFileDescription;
            }
        }

        /// <summary>
        /// method used by SaveFile form to use FileChecksum class code.
        /// </summary>
        /// <param name="ftBlob"></param>
        /// <returns></returns>
        internal Thread UploadAndValidateChecksum(JoinNowFileTransfer ftBlob )
        {
            
            // If file upload dictionary doesn't has key, add checksum and trigers file upload
            if (!m_DictFileUploadList.ContainsKey(ftBlob.FileKey))
            {
                System.Diagnostics.Trace.WriteLine(string.Format("Added to upload list: {0} [{1}]", ftBlob.FileKey, ftBlob.FilePath));
                // The description is left empty, so a failure message for this key shows an empty
                // line unless SetDocumentName supplied a name.
                m_DictFileUploadList.Add(ftBlob.FileKey, string.Empty); // key = file key value = null(legacy code reasons)
            }

            // From now on a second failed size check shows the failure list straight away from the
            // upload thread, instead of waiting for the end of ProcessFiles.
            m_bShowFailedUploadMessageInThread = true;
            // Get call back after file gets uploaded so that we can check for file upload failure
            ftBlob.OnAfterFileUpload += new JoinNowFileTransfer.AfterFileUpload(JoinNowOnAfterFileUpload);

            // The handler is attached before the thread starts so the completion callback cannot
            // be missed. The caller gets the thread back so it can wait for it.
            Thread oUploadThread = new Thread(ftBlob.UploadFile);
            oUploadThread.Start();

            return oUploadThread;
        }

        /// <summary>
        /// Sets the Document Name to be used for Post save messages about failed file upload.
        /// </summary>
        /// <param name="sDocumentKey"></param>
        /// <param name="sDocumentName"></param>
        public void SetDocumentName(string sDocumentKey, string sDocumentName)
        {
            // Document Key will be a fully qualified file which contains itemkey in the end.
            // Let's use the itemkey from this full path.
            sDocumentKey = Path.GetFileNameWithoutExtension(sDocumentKey.Substring(sDocumentKey.LastIndexOf('\\') + 1));
            if (!string.IsNullOrEmpty(sDocumentKey))
            {
                m_DictDocumentNames[sDocumentKey] = sDocumentName;
                System.Diagnostics.Trace.WriteLine(string.Format("{0} document name: {1}", sDocumentKey, sDocumentName));
            }
        }

        private void ValidateFilesUpload(string sFileKey, long lLocalFileSize)
        {
            try
            {
                var lServerFileSize = Common.ActiveEnvironment.ServerObject.GetFileSize(sFileKey);
                // A zero or negative size on either side counts as a failure without a retry. Add
                // throws here if the key is already in the failure dictionary, and the outer catch
                // swallows that.
                if (lServerFileSize <= 0 || lLocalFileSize <= 0)
                {
                    System.Diagnostics.Trace.WriteLine(string.Format("Verify file upload call failed for File key {0}.", sFileKey));
                    System.Diagnostics.Trace.WriteLine(string.Format("Local: {0}, Remote: {1}", lLocalFileSize, lServerFileSize));
                    m_DictFailedFileKeys.Add(sFileKey, m_DictFileUploadList[sFileKey]);
                }
                else if (lServerFileSize < lLocalFileSize && !SkipExecutableCodeContainingFile())
                {
                    // A key already in the failure dictionary has been retried once, so a second
                    // short size ends the retry and only reports it. This keeps the loop to a
                    // single retry.
                    if (m_DictFailedFileKeys.ContainsKey(sFileKey))
                    {
                        System.Diagnostics.Trace.WriteLine(string.Format("Verify file upload again failed for File key {0}", sFileKey));
                        if (m_bShowFailedUploadMessageInThread)
                        {
                            ShowFailedFilesList();
                        }
                    }
                    else
                    {
                        System.Diagnostics.Trace.WriteLine(string.Format("Verify file upload failed once for File key {0}.", sFileKey));
                        // The key is recorded as failed before the retry. A later check with equal
                        // sizes removes it again, so only a retry that verifies correctly clears
                        // the failure.
                        m_DictFailedFileKeys.Add(sFileKey, m_DictFileUploadList[sFileKey]);
                        UploadAndValidateChecksum(sFileKey, m_DictFileUploadList[sFileKey]);
                    }
                }
                else if (lServerFileSize == lLocalFileSize && m_DictFailedFileKeys.ContainsKey(sFileKey))
                {
                    m_DictFailedFileKeys.Remove(sFileKey);
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
        }

        private bool SkipExecutableCodeContainingFile()
        {
            var sOfficeDocExtensions = "|" + ".doc|.docx|.docm|.xlsx|.xls|.xlsm|.ppt|.pptx|.pptm" + "|";
            // The extension list is wrapped in '|' on both sides so that only whole extensions
            // match, for example ".doc" will not match inside ".docx". m_sFileExtension is the
            // extension of the file processed last in ProcessFiles, not necessarily that of
            // sFileKey.
            return Common.ActiveEnvironment.ServerObject.RemoveExecutableCodeFromOffice() && 
                   sOfficeDocExtensions.Contains("|" + m_sFileExtension.ToLower() + "|");
        }

        public int FailedFileUploadCount
        {
            get { return m_DictFailedFileKeys.Keys.Count; }
        }

#endregion

        /// <summary>
        /// Gets the string containing list of file paths / URLs or Commands selected.
        /// If it is a true file path local disk, the <see cref="JoinNowFileMetaData"/> item
        /// should contain full file path in <see cref="JoinNowFileMetaData.FullFilePath"/> property
        /// if just a file key is defined for the file to be saved, then it should be saved in <see cref="JoinNowFileMetaData.FileODMAKey"/> property.
        /// Optionally other properties like BlobKey and Caption can be set.
        /// </summary>
        internal List<JoinNowFileMetaData> SelectedFiles
        {
            get { return m_SelectedFiles; }
            set { m_SelectedFiles = value; }
        }



        /// <summary>
        /// Gets or sets the a <see cref="List{OutlookItem}"/> object that 
        /// contains all list of items selected by the user.
        /// </summary>
        internal List<OutlookItem> SelectedOutlookItems
        {
            get { return m_lstOutlookItems; }
            set { m_lstOutlookItems = value; }
        }

        /// <summary>
        /// Gets or sets the a <see cref="List{GroupwiseItem}"/> object that 
        /// contains all list of items selected by the user.
        /// </summary>
        internal List<GroupwiseItem> SelectedGroupwiseItems
        {
            get { return m_lstGroupwiseItems; }
            set { m_lstGroupwiseItems = value; }
        }


        /// <summary>
        /// Gets or sets the email items to be deleted. 
        /// If user has selected delete files after save to disk, then we will 
        /// keep the item list so that we can delete them after upload otherwise
        /// just close the files and unit will be released.
        /// </summary>
        internal List<object> EmailItemsToBeDeleted
        {
            get { return m_loEmailItemsToBeDeleted; }
            set { m_loEmailItemsToBeDeleted = value; }
        }



        /// <summary>
        /// DocumentKey is the document's itemkey as sent from client.
        /// if multiple pdfs are being selected access _asDocumentKeys[0] to get the doc item key needed.
        /// </summary>
        internal string DocumentKeys
        {
            set
            {
                m_sDocumentKeys = value;

                if (m_sDocumentKeys == null)
                {
                    m_asDocumentKeys = null;
                }
                else
                {
                    // A single key with no '|' still gives an array of length one, which
                    // GetDocumentKey treats as the replace-one-file case.
                    m_asDocumentKeys = m_sDocumentKeys.Split('|');
                }
            }
            
            get { return m_sDocumentKeys;  }
        }

        /// <summary>
        /// Gets or sets the value that determines whether mail and attachments should be uploaded as a single file.
        /// </summary>
        internal bool MailAndAttachments
        {
            get { return m_bMailAndAttachments; }
            set { m_bMailAndAttachments = value; }
        }

        private bool SavingInWordOrLibreOffice
        {
            get
            {
                // Word or LibreOffice in Save mode means the caller only needs an ODMA key back
                // and no local temp copy is made.
                return (ApplicationType == JoinNowAppType.MICROSOFT_WORD || ApplicationType == JoinNowAppType.LIBRE_OFFICE) && AppMode == JoinNowAppMode.Save;
            }
        }

        private bool NewInWord
        {
            get
            {
                return ApplicationType == JoinNowAppType.MICROSOFT_WORD && AppMode == JoinNowAppMode.New;
            }
        }

        /// <summary>
        /// Sets or Gets the local file system path of the Template if any.
        /// </summary>
        internal string Template
        {
            get
            {
                // The template is resolved from EventData only once. An empty string is cached, so
                // later reads never look at EventData again until the setter resets it.
                if (m_sTemplate == null)
                {
                    m_sTemplate = EventData["Template"];
                    if (m_sTemplate == null)
                    {
                        System.Diagnostics.Trace.WriteLine("Template not found trying to get from Selected Template variable");
                        m_sTemplate = EventData["SelectedTemplate"];
                    }
                        
                    // "USECURRENTFILE", compared without case, means no template, so the current
                    // document is saved as it is.
                    if (m_sTemplate == null || (string.Compare(m_sTemplate, "USECURRENTFILE", true) == 0))
                    {
                        m_sTemplate = string.Empty;
                    }
                }
                return m_sTemplate;
            }

            set
            {
                m_sTemplate = value;
                System.Diagnostics.Trace.WriteLine("clsFileChecksum.Template property set to " + m_sTemplate);
            }
        }


        /// <summary>
        /// Gets whether multiple files will have to be saved.
        /// </summary>
        internal bool CanProcessFilesAsync
        {
            get {

                // Async processing needs selected mail items. AsyncOdmaProcessing always returns
                // false, so ODMA-only saves never take this path.
                return m_lstOutlookItems != null ||
                       m_lstGroupwiseItems != null ||
                       AsyncOdmaProcessing;
            }
        }

        private bool AsyncOdmaProcessing
        {
            get
            {
                return false;
            }
        }
    
        /// <summary>
        ///  Gets or sets the event data object.
        /// </summary>
        internal NameValueCollection EventData
        {
            get { return m_oEventData; }
            set { m_oEventData = value; }
        }

        internal JoinNowAppType ApplicationType
        {
            get
            {
                return Common.AppType;
            }
            set
            {
                Common.AppType = value;
            }
        }

        internal JoinNowAppMode AppMode
        {
            get
            {
                return Common.AppMode;
            }

            set
            {
                Common.AppMode = value;
            }
        }

        internal FileSaveMode SaveMode
        {
            get { return m_FileSaveMode; }
            set { m_FileSaveMode = value; }
        }
        

        #region private methods

        private void SetUploadFilePath()
        {
            try
            {

                // 1. Make list of items that need to be saved
                m_loEmailItemsToBeDeleted = null; // If user chooses to delete files after upload to DMS, this list will be populated with mail objects selected to delete.
                bool bGWEmails = this.SelectedGroupwiseItems != null;
                // Groupwise items take priority. When both lists are null, iTotal is 0 and nothing
                // is collected.
                int iTotal = bGWEmails ? m_lstGroupwiseItems.Count : m_lstOutlookItems != null ? m_lstOutlookItems.Count : 0;
                var oFilesToUploadList = new List<KeyValuePair<int, string>>(); // List that contains the objects' saved file names/paths.
                if (iTotal > 0) // Its not empty some emails or files are selected
                {
                    OutlookItem oEmail = null;
                    GroupwiseItem oGWEmail = null;
                    int iFileIndex = 0;
                    // The list is read with i. iFileIndex is the file id: in MailAndAttachments
                    // mode it moves up once per saved file.
                    for (int i = 0; i < iTotal; i++)
                    {
                        bool itemSelected = false;

                        if (bGWEmails)
                        {
                            oGWEmail = m_lstGroupwiseItems[i];
                        }
                        else
                        {
                            oEmail = m_lstOutlookItems[i];
                        }

                        if ((bGWEmails && oGWEmail != null) || (!bGWEmails && oEmail != null))
                        {

                            if (bGWEmails && oGWEmail.Selected)
                            {
                                // add the main mail body
                                oFilesToUploadList.Add(new KeyValuePair<int, string>(iFileIndex, oGWEmail.Save()));
                                itemSelected = true;
                            }
                            else if (!bGWEmails && oEmail.Selected)
                            {
                                oFilesToUploadList.Add(new KeyValuePair<int, string>(iFileIndex, oEmail.Save()));
                                itemSelected = true;
                            }

                            // In MailAndAttachments mode every saved file moves the index on. In
                            // the other mode the index moves once per mail at the end of the loop,
                            // so a mail and its attachments share one index.
                            if (MailAndAttachments && itemSelected)
                            {
                                // next should be attachment of the mail item.. so NEXT file id
                                iFileIndex++;
                            }

                            // add the attachment files.
                            //if the option is MailAndAttachments the next one is also the same file id,      
                            //if the option is Mail only and attachments, next file will be the attachments which have their own id.
                            foreach (Attachment oAttchmt in bGWEmails ? oGWEmail.Attachments : oEmail.Attachments)
                            {
                                if (oAttchmt != null && oAttchmt.Selected)
                                {
                                    string sAttachmentFileName = null;
                                    if (bGWEmails)
                                    {
                                        sAttachmentFileName = oGWEmail.SaveAttachmentJoinNow(oAttchmt.AttachmentNumber);
                                    }
                                    else
                                    {
                                        sAttachmentFileName = oEmail.SaveAttachment(oAttchmt.AttachmentNumber);
                                    }

                                    if (!string.IsNullOrEmpty(sAttachmentFileName) && File.Exists(sAttachmentFileName))
                                    {
                                        oFilesToUploadList.Add(new KeyValuePair<int, string>(iFileIndex, sAttachmentFileName));
                                        if (MailAndAttachments)
                                        {
                                            iFileIndex++;
                                        }
                                    }
                                    else
                                    {
                                        System.Diagnostics.Trace.WriteLine("Failed to save attachment " + oAttchmt.AttachmentNumber);
                                    }
                                }
                            }


                            // Delete Mail items from mailbox after uploading to DMS if the user has decided to do so;
                            if (Common.ActiveEnvironment.User.DeleteEmail)
                            {
                                if (m_loEmailItemsToBeDeleted == null)
                                {
                                    m_loEmailItemsToBeDeleted = new List<object>();
                                }

                                if (bGWEmails)
                                {
                                    m_loEmailItemsToBeDeleted.Add(oGWEmail);
                                }
                                else
                                {
                                    m_loEmailItemsToBeDeleted.Add(oEmail);
                                }
                            }
                            else
                            {
                                // Close the outlook mail item to release the scheduled emails.
                                if (oEmail != null)
                                {
                                    oEmail.Close();
                                }
                            }
                        }

                        if (!MailAndAttachments)
                        {
                            iFileIndex++;
                        }
                    }
                }



                // 2. Now start the upload. - uploading one file to the selected path. No merging with template here.
                foreach (KeyValuePair<int, string> oFileToUpload in oFilesToUploadList)
                {
                    // A missing saved file is only traced and skipped, so it gets no file key and
                    // is never reported as a failed upload.
                    if (File.Exists(oFileToUpload.Value))
                    {
                        JoinNowFileMetaData oMetaData = new JoinNowFileMetaData { FullFilePath = oFileToUpload.Value, FileProperties = new Dictionary<string, object>() };
                        ((Dictionary<string, object>)oMetaData.FileProperties)["index"] = oFileToUpload.Key;
                        oMetaData.BlobKey = Common.DornenoGetUID();

                        // SelectedFiles must be created beforehand, or this Add throws and the
                        // catch below stops the collection.
                        SelectedFiles.Add(oMetaData);
                        Common.StartUploading(oMetaData.BlobKey, Path.GetFileName(oFileToUpload.Value));
                    }
                    else
                    {
                        System.Diagnostics.Trace.WriteLine("File to be uploaded was not found: " + oFileToUpload);

                    }
                }
            }

            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex);
            }
        }


        /// <summary>
        /// If the user has decided to delete mails after uploading to DMS - 
        /// then this method will come into action:-
        /// </summary>
        internal void ProcessEmailItemsToBeDeleted()
        {
            try
            {
                if (this.EmailItemsToBeDeleted != null)
                {
                    // Mails are deleted only when every upload succeeded. In every case the list
                    // is cleared afterwards, so the mails are never deleted later.
                    if (FailedFileUploadCount == 0)
                    {
                        foreach (object oOutlookItem in EmailItemsToBeDeleted)
                        {
                            try
                            {
                                if (oOutlookItem is OutlookItem)
                                {
                                    ((OutlookItem) oOutlookItem).Item.Delete();
                                }
                                else if (oOutlookItem is GroupwiseItem)
                                {
                                    ((GroupwiseItem) oOutlookItem).OnDeleteMailItem(new ProcessEventArgs(string.Empty, 0, true));
                                }

                            }
                            catch (Exception ex)
                            {
                                System.Diagnostics.Trace.WriteLine("Could not delete item from mailbox: " + ex.Message, System.Diagnostics.TraceLevel.Error.ToString());
                            }
                        }
                    }
                    // Clear runs through the property and empties the same list the field points
                    // to, before the reference is dropped.
                    this.EmailItemsToBeDeleted.Clear();
                    this.EmailItemsToBeDeleted = null;
                }
            }

            catch (Exception ex)
            {
                System.Diagnostics.Trace.Write(ex);
            }
        }

        /// <summary>
        /// Decides the file key to be uploaded in TRIM file version, or TRIM record.
        /// </summary>
        /// <param name="iSelectedFile"></param>
        /// <param name="oFileMetaData"></param>
        /// <returns></returns>
        internal string GetDocumentKey(int iSelectedFile, JoinNowFileMetaData oFileMetaData)
        {
            try
            {
                if (m_sDocumentKeys == null && this.EventData != null)
                {
                    m_bUseItemKeyForDocumentItems = false;

                    if (this.SaveMode == FileSaveMode.VERSION_FOR_SELECTED_DOC)
                    {
                        this.DocumentKeys = EventData["DocumentItemKeys"];
                    }
                    else
                    {
                        this.DocumentKeys = EventData["ItemKey"];
                    }

                    // When the selected-document key list is absent, the single item key is used
                    // instead and is flagged, so the "|#A" suffix is only added in that fallback
                    // case.
                    if (m_sDocumentKeys == null)
                    {
                        m_bUseItemKeyForDocumentItems = true;
                        this.DocumentKeys = EventData["ItemKey"];
                    }
               
                    if (m_sDocumentKeys == null)
                    {
                        // Setting the string without going through DocumentKeys leaves the split
                        // array null, so later calls skip the lookup and return null instead of
                        // reading EventData again.
                        m_sDocumentKeys = string.Empty; // So that next time this code doesn't get called and will return nulls.
                    }
                }

                if (m_asDocumentKeys != null)
                {
                    if (m_asDocumentKeys.Length == 1)
                    {
                        if (this.SaveMode == FileSaveMode.VERSION_FOR_SELECTED_DOC && m_bUseItemKeyForDocumentItems)
                        {
                            // This is an ordinal string comparison, not a numeric version
                            // comparison, so a server version of "6.0.9" sorts above "6.0.15" and
                            // also gets the "|#A" suffix.
                            if (string.Compare(Common.ActiveEnvironment.ServerVersion, "6.0.15") > 0)
                            {
                                // The suffix carries the position of the selected file, so the
                                // first file yields "key|#A0" and the second "key|#A1".
                                return m_asDocumentKeys[0] + "|#A" + iSelectedFile; // On AP 223 upwards itemkey could come like 7361215|#A1
                            }
                        }
                        return m_asDocumentKeys[0];
                    }

                    var oFileProperties = (Dictionary<string, object>)oFileMetaData.FileProperties;
                    // The "index" property set while collecting mail items wins over the loop
                    // position, so a mail and its attachments can share one document key when they
                    // were saved under the same index.
                    int iDocKeyIndex = (oFileProperties != null && oFileProperties["index"] != null) ? (int)oFileProperties["index"] : iSelectedFile;

                    //add multiple items for a message to form an part of Reply of encomail.
                    if (iSelectedFile > 1 && m_asDocumentKeys.Length > SelectedFiles.Count)
                    {
                        // Spreads the later files evenly over the remaining keys when there are
                        // more keys than files: with 7 keys and 4 files, step is 6 / 3 = 2, so
                        // files 2 and 3 take keys 3 and 5. Key 0 and file 1 are never reached here
                        // because the condition needs iSelectedFile above 1.
                        int step = (m_asDocumentKeys.Length - 1) / (SelectedFiles.Count - 1);
                        iDocKeyIndex = 1 + (step * (iSelectedFile  - 1)); //Pick up the next ItemKey
                    }

                    if (iDocKeyIndex < m_asDocumentKeys.Length)
                    {
                        return m_asDocumentKeys[iDocKeyIndex];
                    }
                }
            }

            catch (Exception ex)
            {
                System.Diagnostics.Trace.Write(ex);
            }
            return null;
        }

        /// <summary>
        /// Deletes temporary files once their upload is completed.
        /// </summary>
        internal void CleanupTempFiles()
        {
            if(SelectedOutlookItems != null || SelectedGroupwiseItems != null)
            {
                // Runs only for mail saves, where every entry in SelectedFiles is a temp copy this
                // class created. Documents picked from disk are not deleted.
                foreach (JoinNowFileMetaData oFileMetaData in SelectedFiles)
                {
                    CleanupTempFiles(oFileMetaData);
                }
            }
        }

        /// <summary>
        /// Deletes Temporary Outlook mail body files etc.
        /// </summary>
        /// <param name="oFileMetaData"></param>
        private void CleanupTempFiles(JoinNowFileMetaData oFileMetaData)
        {
            try
            {
                string sExt = Path.GetExtension(oFileMetaData.FullFilePath);
                if (File.Exists(oFileMetaData.FullFilePath))
                {
                    File.Delete(oFileMetaData.FullFilePath);
                }

                // The temp copy made in ProcessFiles is named after the file key plus the original
                // extension, next to the source file. A copy in the configured temp directory is
                // not removed here.
                var sAttachmentPath = Path.Combine(Path.GetDirectoryName(oFileMetaData.FullFilePath), oFileMetaData.BlobKey + sExt);
                if (File.Exists(sAttachmentPath))
                {
                    File.Delete(sAttachmentPath);
                }
            }

            catch (Exception ex)
            {
                System.Diagnostics.Trace.Write(ex);
            }
        }


        /// <summary>
        /// Sets the event data object
        /// </summary>
        /// <param name="oEventData"></param>
        internal void SetEventData(EO.WebBrowser.JSObject oEventData)
        {
            try
            {
                if (oEventData != null)
                {
                    if (m_oEventData == null)
                    {
                        m_oEventData = new NameValueCollection();
                    }
                    else
                    {
                        m_oEventData.Clear();
                    }

                    // Only these keys are copied. Empty values are left out, so a missing key
                    // reads as null from EventData and the fallbacks in Template and
                    // GetDocumentKey apply.
                    string[] asEventDataKeys = { "ItemKey", "DocumentItemKeys", "Template", "FileDescription" , "SelectedTemplate"};
                    foreach (string sKey in asEventDataKeys)
                    {
                        try
                        {
                            string sValue = oEventData[sKey] as string;
                            System.Diagnostics.Trace.WriteLine(string.Format("EventData {0}:{1}", sKey, sValue));

                            if (!string.IsNullOrEmpty(sValue))
                            {
                                m_oEventData.Add(sKey, sValue);
                            }
                        }

                        catch (Exception ex)
                        {
                            System.Diagnostics.Trace.Write(ex);
                        }
                    }
                }
            }

            catch (Exception ex)
            {
                System.Diagnostics.Trace.Write(ex);
            }
        }

        internal DialogResult StartProcessingFilesAsync()
        {
            try
            {
                if (CanProcessFilesAsync)
                {
                    if (AsyncOdmaProcessing)
                    {
                        PrepareForAsyncOdmaProcessing();
                    }

                    // Processing runs on its own thread and the dialog returns OK at once. Upload
                    // failures are reported later through a message box.
                    Thread oProcessFileThread = new Thread(ProcessFilesInThread);
                    oProcessFileThread.Start();

                    return DialogResult.OK;
                }
            }

            catch (Exception ex)
            {
                System.Diagnostics.Trace.Write(ex);
            }

            return DialogResult.Cancel;
        }

        private void PrepareForAsyncOdmaProcessing()
        {
            try
            {
                JoinNowFileMetaData oFileMetaData = this.SelectedFiles[0];
                
                if (string.IsNullOrEmpty(oFileMetaData.BlobKey))
                {
                    oFileMetaData.BlobKey = Common.DornenoGetUID();
                }

                m_oSaveFileResponse.OdmaFileKey = Common.Dorneno2Odma(oFileMetaData.BlobKey, Common.ActiveEnvironment, string.Empty, oFileMetaData.FileFormat);
            }

            catch (Exception ex)
            {
                System.Diagnostics.Trace.Write(ex);
            }
        }

        private void ProcessFilesInThread()
        {
            // Deleting mails and cleaning up temp files wait for ProcessFiles, but the uploads
            // started inside it run on their own threads and may still be running.
            ProcessFiles();

            //SaveAs is correct method to get into if the user saves it as via word itself - in this case need to call the delete after upload method:-
            if (this.ApplicationType != JoinNowAppType.LIBRE_OFFICE) 
            {
                ProcessEmailItemsToBeDeleted();
            }
            
            CleanupTempFiles();
        }

        #endregion


        #region BUSINESS LOGIC TO SAVE FILE TO DMS

        internal DialogResult ProcessFiles()
        {
            
            try
            {
                System.Diagnostics.Trace.WriteLine("Inside ProcessFiles.");
                string sODMALink = string.Empty;
                string sFilePath = string.Empty;
                string sFileKey = string.Empty;
                int iAttachmentIndex = -1;
                bool bIsMailItem = false;

                // 1. Set UploadFilePath. It can get the outlook items path or the uploadfile path from client.
                SetUploadFilePath();

                // 2. Upload Files - multiple sessions hence multiple file key.
                int iSelectedFileCount = this.SelectedFiles.Count;
                System.Diagnostics.Trace.WriteLine("iSelectedFileCount: " + iSelectedFileCount.ToString());
                for (int iSelectedFile = 0; iSelectedFile < iSelectedFileCount; iSelectedFile++)
                {
                    System.Diagnostics.Trace.WriteLine("SelectedFile: " + SelectedFiles[iSelectedFile]);
                    JoinNowFileMetaData oFileMetaData = SelectedFiles[iSelectedFile];

                    // Word sends FilePath as full ODMA Link - can be form: file:///opentext/filekeys/0000.scp
                    if (this.SavingInWordOrLibreOffice || this.NewInWord)
                    {
                        System.Diagnostics.Trace.WriteLine("oFileMetaData.FileODMAKey: " + oFileMetaData.FileODMAKey);
                        sODMALink = oFileMetaData.FileODMAKey;
                        // ODMA keys sent by Word can lack an extension, so the file format is
                        // appended to make the extension checks below work.
                        if (Path.GetExtension(sODMALink) == "")
                        {
                            sODMALink = sODMALink + oFileMetaData.FileFormat;
                        }
                    }
                    else
                    {
                        sODMALink = oFileMetaData.FullFilePath;
                    }
                    System.Diagnostics.Trace.WriteLine("sFilePath: " + sODMALink);

                    sFileKey = oFileMetaData.BlobKey;
                    if (string.IsNullOrEmpty(sFileKey))
                    {
                        sFileKey = Common.DornenoGetUID();
                        oFileMetaData.BlobKey = sFileKey;
                    }
                    // else it is a FileObject ODMA link

                    // We have to put the document key in the Item of this file..
                    if (this.EventData != null)
                    {
                        // Nothing is uploaded when EventData is null, because all the work of the
                        // loop sits inside this block.
                        string sDocumentKey = GetDocumentKey(iSelectedFile, oFileMetaData);
                        sFilePath = Path.GetFileName(sODMALink);
                        if (string.IsNullOrEmpty(sFilePath) || (!sFilePath.ToUpper().EndsWith(".MSG") && !sFilePath.ToUpper().EndsWith(".EML")))
                        {
                            bIsMailItem = false;
                        }
                        else
                        {
                            bIsMailItem = true;
                        }

                        if (bIsMailItem)
                        {
                            switch (Common.AppType)
                            {
                                case JoinNowAppType.GROUPWISE:
                                case JoinNowAppType.WINDOWS_EXPLORER:
                                    break;
                                default:
                                    // For Outlook and other hosts the stored name becomes only
                                    // ".MSG". Groupwise and Explorer keep the real file name.
                                    sFilePath = string.Empty + ".MSG";
                                    break;
                            }
                        }

                        var sItemDescription = string.Empty;
                        if (EventData["FileDescription"] != null)
                        {
                            sItemDescription = EventData["FileDescription"];
                        }
                        

                        // Get scanfile template - if asynchronous office, always save as docx (word processing - don't need a template to be used, just replace the document content)
                        System.Diagnostics.Trace.WriteLine("Calling Templates");
                        if (this.Template.Length > 0 && Common.AppType == JoinNowAppType.MICROSOFT_WORD)
                        {
                            string sFilePathExtension = Path.GetExtension(sODMALink);
                            // A ".DOTX" template always produces a ".DOCX" document. Replace
                            // changes every occurrence of the extension text in the path, not only
                            // the one at the end.
                            if (string.Compare(Path.GetExtension(Template), ".DOTX", true) == 0 && (string.Compare(sFilePathExtension, ".DOCX", true) != 0))
                            {
                                if(!string.IsNullOrEmpty(sFilePathExtension))
                                {
                                    sODMALink = sODMALink.Replace(sFilePathExtension, ".DOCX");
                                }
                                else
                                {
                                    sODMALink = sODMALink + ".DOCX";
                                }
                            }
                        }
                        else if(string.IsNullOrEmpty(Path.GetExtension(sODMALink)))
                        {
                            sODMALink = sODMALink + sDefaultExtension;
                        }
                                
                        if (this.Template.Length > 0 && Common.AppType == JoinNowAppType.MICROSOFT_EXCEL)
                        {
                            sFilePath = string.Empty;
                        }

                        this.NewFileForEmptyTemplate(sODMALink, sFileKey);

                        // A file name is sent with the item only from Explorer, Outlook or
                        // Groupwise.
                        if (Common.AppType != JoinNowAppType.WINDOWS_EXPLORER && Common.AppType != JoinNowAppType.OUTLOOK && Common.AppType != JoinNowAppType.GROUPWISE)
                        {
                            sFilePath = string.Empty;
                        }

                        string sFileExtension = Path.GetExtension(sODMALink);
                        // Kept for SkipExecutableCodeContainingFile, which runs later on an upload
                        // thread and reads whatever file was processed last.
                        m_sFileExtension = sFileExtension;

                        if (!string.IsNullOrEmpty(Template) &&
                            Common.AppType == JoinNowAppType.MICROSOFT_WORD &&
                            Common.AppMode == JoinNowAppMode.New)
                        {
                            string sExtn = Path.GetExtension(Template).ToUpper();
                            // A Word document made from an ".RTF" or ".DOT" template is inserted
                            // as ".DOC" whatever its path says.
                            if(sExtn == ".RTF" || sExtn == ".DOT")
                            {
                                sFileExtension = sDefaultExtension;
                                oFileMetaData.FileFormat = sFileExtension;
                            }
                        }

                        // Get file item
                        string sFileItemXML = Common.GetBlobXML(sFileKey, sDocumentKey, sFilePath, sItemDescription, Template);
                        System.Diagnostics.Trace.Write("sFileItemXML: " + sFileItemXML);

                        if(Common.ActiveEnvironment != null)
                        {
                            System.Diagnostics.Trace.WriteLine("Active env is not null");
                        }

                        if (Common.ActiveEnvironment.ServerObject != null)
                        {
                            System.Diagnostics.Trace.WriteLine("Active env ServerObject is not null");
                        }
                        else
                        {
                            System.Diagnostics.Trace.WriteLine("recreating serverobject");
                            System.Diagnostics.Trace.WriteLine("ServerLocation Url: " + Common.ActiveEnvironment.ServerLocation);
                            System.Diagnostics.Trace.WriteLine("Temp Path: " + Common.ActiveEnvironment.DornenoConfig(RegSettingKey.TempPath));
                            
                            if (Common.ActiveEnvironment.User == null)
                            {
                                System.Diagnostics.Trace.WriteLine("User object is null");
                            }

                            System.Diagnostics.Trace.WriteLine("Current user: " + Common.CurrentUser);

                            // The server connection is rebuilt when it is missing. TestConnection
                            // is only traced, so InsertItem is tried even after a failed test.
                            Common.ActiveEnvironment.ServerObject = new ServerConn(false, Common.CurrentUser,
                            string.Empty, true, Common.ActiveEnvironment, string.Empty);
                            System.Diagnostics.Trace.WriteLine("recreating serverobject Done");
                        }

                        if (Common.ActiveEnvironment.ServerObject.TestConnection())
                        {
                            System.Diagnostics.Trace.WriteLine("Connection Ok");
                        }
                        else
                        {
                            System.Diagnostics.Trace.WriteLine("Test Connection Failed");
                        }
                        
                        // Save to DMS
                        Common.ActiveEnvironment.ServerObject.InsertItem(sFileItemXML, sFileExtension);
                        System.Diagnostics.Trace.WriteLine("Call InsertItem");

                        // If attachment, and must be saved to server, check whether we need to mark them as attachments
                        if (this.AppMode == JoinNowAppMode.Save && bIsMailItem)
                        {
                            switch (Common.AppType)
                            {
                                case JoinNowAppType.OUTLOOK:
                                    // The counter moves only for mail items, so the n-th mail file
                                    // is matched to the n-th selected Outlook item. This holds
                                    // only while files and items stay in the same order.
                                    iAttachmentIndex++;
                                    if (iAttachmentIndex < SelectedOutlookItems.Count)
                                    {
                                        OutlookItem oItem = SelectedOutlookItems[iAttachmentIndex];
                                        if (oItem != null)
                                        {
                                            oItem.SaveItemDetails(sFileKey, sODMALink);
                                        }
                                    }
                                    break;
                                default:
                                    break;
                            }
                        }

                        // If asynchronous, no need to open the document
                        System.Diagnostics.Trace.WriteLine("SavingInWordOrPowerPointOrLibreOffice: " + SavingInWordOrLibreOffice.ToString());
                        if (this.SavingInWordOrLibreOffice || (NewInWord && this.Template.Length == 0))
                        {

                            if (!AsyncOdmaProcessing) // In async processing, file key is converted already
                            {
                                m_oSaveFileResponse.OdmaFileKey = Common.Dorneno2Odma(oFileMetaData.BlobKey, Common.ActiveEnvironment, string.Empty, oFileMetaData.FileFormat);
                            }
                        }
                        else 
                        {
                            // Save file to disk
                            string sTempFileDir = Common.ActiveEnvironment.DornenoConfig(RegSettingKey.TempPath, string.Empty);
                            if (sTempFileDir.Length == 0)
                            {
                                sTempFileDir = Path.Combine(Path.GetTempPath(), Common.ActiveEnvironment.EnvironmentKey);
                            }
                            
                            if (!Directory.Exists(sTempFileDir))
                            {
                                Directory.CreateDirectory(sTempFileDir);
                            }
                            
                            sTempFileDir = Path.Combine(sTempFileDir, (sFileKey + Path.GetExtension(sODMALink)));
                            
                            // Without a template the file is copied to the temp name first.
                            // File.Copy throws if a file of that name already exists, and the
                            // catch ends the whole loop.
                            if (this.Template.Length == 0 && !string.Equals(sODMALink, sTempFileDir, StringComparison.OrdinalIgnoreCase))
                            {
                                File.Copy(sODMALink, sTempFileDir);
                            }

                            m_oSaveFileResponse.FileKey = sFileKey;
                            // Check merge status
                            if (Template.Length > 0)
                            {
                                // With a template the merge does its own upload, so the size check
                                // and the retry are not used for merged files.
                                MergeItemWithFile(sDocumentKey, sFileKey, Template);

                                m_oSaveFileResponse.OdmaFileKey = Common.Dorneno2Odma(sFileKey, Common.ActiveEnvironment, string.Empty, oFileMetaData.FileFormat);
                            }
                            else
                            {
                                // For mail items the description joins the item description and
                                // the file name. For other files only the file name is used, which
                                // is empty outside Explorer, Outlook and Groupwise.
                                UploadAndValidateChecksum(sFileKey, (bIsMailItem ? sItemDescription : string.Empty) + sFilePath);
                            }
                        }

                    }
                }

                // Iterate through failed upload dictionary and display message to user on save to DMS failure.
                if (FailedFileUploadCount > 0)
                {
                    ShowFailedFilesList();
                }
                return DialogResult.OK;
            }

            catch(Exception ex)
            {
                System.Diagnostics.Trace.Write(ex);
            }
            return DialogResult.Cancel;
        }

        private void NewFileForEmptyTemplate(string sFilePath, string sFileKey)
        {
            try
            {
                if (Template.Length == 0 && Common.AppType == JoinNowAppType.MICROSOFT_WORD && Common.AppMode == JoinNowAppMode.New)
                {
                    System.Diagnostics.Trace.WriteLine("NewFileForEmptyTemplate: Creating an empty file, user has choosen current empty file as template");
                    string sTempFileDir = string.Empty;

                    // Get Temp path where file is to be saved (from client)
                    sTempFileDir = Common.ActiveEnvironment.DornenoConfig(RegSettingKey.TempPath, string.Empty);

                    if (sTempFileDir.Length == 0)
                    {
                        sTempFileDir = Path.Combine(Path.GetTempPath(), Common.ActiveEnvironment.EnvironmentKey);
                    }

                    // Create file in temp directory
                    using(File.Create(Path.Combine(sTempFileDir, (sFileKey + Path.GetExtension(sFilePath))))){}
                }
            }

            catch (Exception ex)
            {
                Common.LogError(ex, "NewFileForEmptyTemplate");
            }
        }


        // Merge SelectedFile with the required template
        // See ScanFile.frm for more variables.
        // For MergeChoices.
        private void MergeItemWithFile(string sDocumentKey, string sItemKey, string sTemplatePath)
        {
            try
            {
                sTemplatePath = sTemplatePath.TrimEnd().ToUpper();
                // The path is in upper case after the line above, so the later ToUpper is
                // redundant. ".DOTX" is merged here only when the server asks for client-side
                // merging, otherwise it goes to the RTF merge.
                if (sTemplatePath.EndsWith(".DOT") || sTemplatePath.EndsWith(".WVD") ||(sTemplatePath.ToUpper().EndsWith(".DOTX") && Common.ActiveEnvironment.ServerObject.UseClientMerge))
                {
                    // Do doc merge
                    this.MergeItemWithDOT(sItemKey, sTemplatePath);
                }
                else
                {
                    MergeItemWithRTF(sDocumentKey, sItemKey, sTemplatePath);
                }
            }

            catch (Exception ex)
            {
                Common.LogError(ex, "MergeItemWithFile");
            }
        }

        private void MergeItemWithDOT(string sItemKey, string sTemplate)
        {
            string sSourceFile = null;
            string sSourceTemplate = null;
            string sRenamedFile = null;
            string sRenamedTemplate = null;
            string sTempFile = null;
            string sCommandPath = null;
            string sArgs = null;
            string sCurrentTemplate = null;
            try
            {
                
                ///Download default template file
                JoinNowFileTransfer oConn = new JoinNowFileTransfer("MERGEFILE_" + Common.Odma2Dorneno(sItemKey, Common.ActiveEnvironment), true, Common.CurrentUser, Common.ActiveEnvironment)
                {
                    Template = sTemplate
                };
                oConn.DownloadFile();
                sSourceFile = oConn.FilePath;
                oConn.TearDown();
                
                ///Now download the actual template
                oConn = new JoinNowFileTransfer("TEMPLATE_" + sTemplate, true, Common.CurrentUser, Common.ActiveEnvironment);
                oConn.DownloadFile();
                sSourceTemplate = oConn.FilePath;
                oConn.TearDown();
                
                ///Now setup the temp location where file will be saved after merge
                oConn = new JoinNowFileTransfer(sItemKey, true, Common.CurrentUser, Common.ActiveEnvironment);
                sTempFile = oConn.FilePath;

                // The non-short-circuit '&' evaluates both File.Exists calls. If either download
                // is missing, no merge is done, but the upload below still runs for whatever is at
                // sTempFile.
                if (File.Exists(sSourceFile) & File.Exists(sSourceTemplate))
                {
                    if (sTemplate.ToUpper().EndsWith(".WVD"))
                    {
                        // For ".WVD" the template itself becomes the result file, and the merge
                        // source is kept as LASTMRG.DOC in the per-user "~DDC" folder in place of
                        // any earlier copy.
                        File.Move(sSourceTemplate, sTempFile);
                        sCurrentTemplate = Path.GetTempPath();
                        sCurrentTemplate = Path.Combine(sCurrentTemplate, "~DDC");
                        sCurrentTemplate = Path.Combine(sCurrentTemplate, Common.CurrentUser);
                        if (!Directory.Exists(sCurrentTemplate))
                        {
                            try
                            {
                                Directory.CreateDirectory(sCurrentTemplate);
                            }
                            catch (Exception ex)
                            {
                                Common.LogError(ex, "MergeItemWithDot");
                            }
                        }
                        if (Directory.Exists(sCurrentTemplate))
                        {
                            sCurrentTemplate = Path.Combine(sCurrentTemplate, "LASTMRG.DOC");
                            try
                            {
                                if (File.Exists(sCurrentTemplate))
                                {
                                    File.Delete(sCurrentTemplate);
                                }
                                File.Move(sSourceFile, sCurrentTemplate);
                            }
                            catch (Exception ex)
                            {
                                Common.LogError(ex, "MergeItemWithDot");
                            }
                        }
                    }
                    else
                    {
                        //use DDMERGE.EXE to do the merge
                        sCommandPath = Path.Combine(System.Environment.GetEnvironmentVariable("windir"), "ddmerge.exe");
                        sRenamedFile = sSourceFile;
                        if (sTemplate.ToUpper().EndsWith(".DOTX"))
                        {
                            // ".DOTX" downloads are renamed to ".DOCX" so the merge writes a
                            // document and not a template. Other downloads only lose the
                            // ".dorneno" suffix.
                            sRenamedTemplate = sSourceTemplate.Replace(".DOTX.dorneno", ".DOCX");
                        }
                        else
                        {
                            sRenamedTemplate = sSourceTemplate.Replace(".dorneno", "");
                        }

                        //clear any existance of that template
                        if (File.Exists(sRenamedTemplate))
                        {
                            File.Delete(sRenamedTemplate);
                        }

                        File.Move(sSourceTemplate, sRenamedTemplate);
                        int i = 0;
                        System.Text.StringBuilder sbArgs = new System.Text.StringBuilder();
                        // Builds seven quoted arguments: template, source, three empty ones and
                        // then "1" twice. The argument positions must not move.
                        for (i = 1; i <= 7; i++)
                        {
                            if (sbArgs.Length > 0)
                            {
                                sbArgs.Append(" ");
                            }

                            sbArgs.Append("\"");
                            switch (i)
                            {
                                case 1:
                                    sbArgs.Append(sRenamedTemplate);
                                    break;
                                case 2:
                                    sbArgs.Append(sRenamedFile);
                                    break;
                                case 6:
                                    sbArgs.Append("1");
                                    break;
                                case 7:
                                    sbArgs.Append("1");
                                    break;
                            }
                            sbArgs.Append("\"");
                        }

                        sArgs = sbArgs.ToString(); // make sure that this DDMERGE.EXE is in the path ..

                        System.Diagnostics.Process p = System.Diagnostics.Process.Start(sCommandPath, sArgs);
                        // The merge runs to completion before the result is moved into place. The
                        // exit code is not checked.
                        p.WaitForExit();
                        File.Move(sRenamedTemplate, sTempFile);
                    }
                }
                oConn.CreateVersion = true;
                // The upload starts on its own thread and no completion handler is attached, so
                // merged files never reach the failure list.
                Thread oUploadThread = new Thread(oConn.UploadFile);
                oUploadThread.Start();
            }

            catch (Exception ex)
            {
                Common.LogError(ex, "frmSaveFile.MergeItemWithDot");
            }
        }

        private void MergeItemWithRTF(string sDocumentKey, string sItemKey, string sTemplatePath)
        {
            JoinNowFileTransfer oConn = new JoinNowFileTransfer(sItemKey, true, Common.CurrentUser, Common.ActiveEnvironment);
            oConn.GetRTFMergeFile(sDocumentKey, sTemplatePath);
            oConn.TearDown();
        }

        


        /// <summary>
        /// This function writes the failed files to the screen to notify the user.
        /// </summary>
        public void ShowFailedFilesList()
        {
            if (Common.ActiveEnvironment.ValidateFilesAfterUpload)
            {
                System.Text.StringBuilder sFailedFileDescriptions = new System.Text.StringBuilder();
                foreach (var item in m_DictFailedFileKeys)
                {
                    // While showing the file names in the failed file upload message box
                    // check if the calling asynchronous task has added document name to be 
                    // displayed in the message box, otherwise just default to filedescription.
                    var sName = m_DictDocumentNames.ContainsKey(item.Key) ? m_DictDocumentNames[item.Key] : item.Value;
                    sFailedFileDescriptions.AppendLine(sName);
                }

                if (sFailedFileDescriptions.Length > 0)
                {
                    // Can be called from an upload thread as well as from the processing thread.
                    // The message text is looked up in the last used language, "nl" by default.
                    MessageBox.Show(Common.MainWindowWrapper, Common.LoadString("FILEUPLOADFAILED", Common.LoadReg("LastLanguage", "nl")) + Environment.NewLine + sFailedFileDescriptions.ToString(), "JOIN Now");
                }
            }
        }

        #endregion

        #region Data Members


        private List<JoinNowFileMetaData> m_SelectedFiles;
        private List<OutlookItem> m_lstOutlookItems;    // List of outlook items that have been selected for upload to Server
        private List<GroupwiseItem> m_lstGroupwiseItems; // List of Groupwise items that have been selected for upload to Server
        private List<object> m_loEmailItemsToBeDeleted; //In case the user decides to delete mails after upload to DMS
        // Key = Document Key
        // means this file is set to replace multiple existing files. (a|b|c) - the files are replaced in the order of selection
        private string[] m_asDocumentKeys;

        // Description = Document Key/TFVR Key Sent from Client
        // means this file is set to replace one existing file (a)
        private string m_sDocumentKeys;

        private bool m_bUseItemKeyForDocumentItems;
        private NameValueCollection m_oEventData;

        private FileSaveMode m_FileSaveMode;

        // Local file path of the template - could be PPT, DOC, XLS, DOTX etc
        private string m_sTemplate;

        private bool m_bMailAndAttachments;
        private const string sDefaultExtension = ".DOC";

        private bool m_bShowFailedUploadMessageInThread;

        private JoinNowSaveFileResponse m_oSaveFileResponse = new JoinNowSaveFileResponse();
        /// <summary>
        /// Gets the file extension from file metadata.
        /// This is used in Word skip macros document check.
        /// </summary>
        private string m_sFileExtension = string.Empty;

    #endregion

    }
}
