using System.Diagnostics;
using System.Xml;
using System.Collections.Generic;
using System.Windows.Forms;
using System;
using System.IO;


namespace JoinNow
{
  /// <summary>
  /// Wraps one mail item. Saving the item and its attachments goes through events, and subscribers
  /// do the actual mail client work.
  /// </summary>
  public class GroupwiseItem
  {
#pragma warning disable 0108
    public frmMain JoinNowForm                  = null;
#pragma warning restore 0108
    
    private bool m_bSelected                     = true; // set default to selected
    private List<Attachment> m_lstAttachments    = new List<Attachment>(); 
    private Object m_gwCommander                 = null; // GroupWiseCommander for this item
    private XmlDocument m_xmlItemMetadata        = null; // xml of $ITEM / item metadata

    public event EventHandler ThresholdReached;
    public event EventHandler SaveMailItem;
    public event EventHandler DeleteMailItem;
    public event EventHandler SaveAttachment;

    #region public properties


    public string Subject             { get; set; }
    public string SenderEmail         { get; set; }
    public string ToEmail             { get; set; }
    public string CCEmail             { get; set; }

    public DateTime SentOn            { get; set; }
    public DateTime ReceivedDate      { get; set; } 
    public DateTime Start             { get; set; }
    public DateTime End               { get; set; }

    public bool Selected                        
    {
      get
      { 
        return m_bSelected; 
      }
      set
      { 
        m_bSelected = value; 
      }
    }
    
    public string CurrentFolder       { get; set; }

    public int Index                  { get; set; }

    public int Size                   { get; set; }

    public List<Attachment> Attachments
    {
      get { return m_lstAttachments; }
      set { m_lstAttachments = value; }
    }

    /// <summary>
    /// Setting metadata also fills Subject, the email fields and the dates from fixed tag names. A
    /// missing tag makes the [0] lookup throw in this setter, except the CC (EMAIL3), which a mail
    /// without CC leaves out.
    /// </summary>
    public XmlDocument ItemMetadata 
    {
      get
      {
        return m_xmlItemMetadata;
      }
      set
      {
        this.m_xmlItemMetadata = value;
        if (this.m_xmlItemMetadata != null)
        {
          // hardcoded for STD_EMAIL store
          this.Subject = ItemMetadata.GetElementsByTagName("SUBJECT1")[0].InnerText;
          this.SenderEmail = ItemMetadata.GetElementsByTagName("EMAIL1")[0].InnerText;
          this.ToEmail = ItemMetadata.GetElementsByTagName("EMAIL2")[0].InnerText;
          this.CCEmail = ItemMetadata.GetElementsByTagName("EMAIL3")[0]?.InnerText;
          this.SentOn = Convert.ToDateTime(ItemMetadata.GetElementsByTagName("RECEIVED_DATE")[0].InnerText);
          this.ReceivedDate = Convert.ToDateTime(ItemMetadata.GetElementsByTagName("RECEIVED_DATE")[0].InnerText);
          // Start and End are stamped with the time the metadata was assigned, not with values
          // read from the metadata.
          this.Start = System.DateTime.Now;
          this.End = System.DateTime.Now;
        }
      }
    }
    #endregion

    /// <summary>
    /// With no subscriber nothing is saved, yet callers still get the path they built.
    /// </summary>
    public void OnSaveMailItem(ProcessEventArgs oEventArgs)
    {
      if (SaveMailItem != null)
      {
        SaveMailItem(this, oEventArgs);
      }
    }

    public void OnDeleteMailItem(ProcessEventArgs oEventArgs)
    {
      if (DeleteMailItem != null)
      {
        System.Diagnostics.Trace.WriteLine("Groupwise on Delete mail item event", TraceLevel.Verbose.ToString());

        DeleteMailItem(this, oEventArgs);
      }
    }

    public void OnSaveAttachment(ProcessEventArgs oEventArgs)
    {
      if (SaveAttachment != null)
      {
        System.Diagnostics.Trace.WriteLine("Groupwise on Save Attachment", TraceLevel.Verbose.ToString());

        SaveAttachment(this, oEventArgs);
      }
    }

    /// <summary>
    /// Show and process dialog for JoinNow to add attachments to groupwise item
    /// </summary>
    /// <returns>/// The absolute path of all the saved attachments are returned. <br/>
    /// Different files are places next to each other, separated by the '|' char<br/>
    /// for example : c:\o\abc.txt|c:\o\Document.pdf</returns>
    public string AddAttachments()
    {
      // Stays empty if the dialog is cancelled, nothing is selected, or an exception occurs before
      // the first file.
      string sFilePath   = string.Empty;
      
      try
      {
	      // Since this starts the propery dialog, this call has to be executed synchronously!
	      if (JoinNowForm != null)
	      {
	        JoinNowForm.CurrentApplicationType = Entities.JoinNowAppType.Groupwise;
	        JoinNowForm.Appmode = Entities.JoinNowAppMode.CollapsedSelectForm;
	        // This dialog is modal and blocks until the user closes it.
	        if(JoinNowForm.ShowDialog() == DialogResult.OK)
	        {
            if (JoinNowForm.SelectedJoinBlobs != null && JoinNowForm.SelectedJoinBlobs.Count > 0)
	          {
	            System.Diagnostics.Trace.WriteLine("Group wise add attachments", TraceLevel.Verbose.ToString());
	            string sAttachmentName   = string.Empty;
	            string sAttachmentSource = string.Empty;
	            JoinNowFileTransfer jnTransfer = null;
	            int iNumAttachments = 0;

	            // Continue with all non-cancelled files or if they are already saved
              foreach (Entities.JoinBlob blob in JoinNowForm.SelectedJoinBlobs)
	            {
	              // Get full destination path
                sAttachmentSource = Common.Dorneno2Odma(blob.FileKey, Common.ActiveEnvironment, string.Empty, blob.Extension);

                // Blobs without a resolvable source and blobs the user deselected are skipped.
                if (!string.IsNullOrEmpty(sAttachmentSource) && blob.Selected)
                {
                  jnTransfer = new JoinNowFileTransfer(sAttachmentSource, true /*bUploadToDorneno*/, Common.CurrentUser, Common.ActiveEnvironment);

                  // Zero from DownloadFile means success. Failed downloads are skipped without
                  // raising an error.
                  if (jnTransfer != null && jnTransfer.DownloadFile() == (int)Common.ODMA_Download.ODMA_DOWNLD_OK)
                  {
                    sAttachmentName = blob.FileName.Trim();

                    // Any changes wanted ?
                    if (!string.IsNullOrEmpty(blob.ChangedName) && string.Compare(blob.FileName, blob.ChangedName, true) != 0)
                    {
                      // The extension is appended only if missing, compared without case. For
                      // example, "Report" with ".pdf" becomes "Report.pdf", while "report.PDF"
                      // stays as it is.
                      sAttachmentName = blob.ChangedName.Trim();
                      // Check extension
                      if (!string.IsNullOrEmpty(blob.Extension) && !sAttachmentName.ToUpper().EndsWith(blob.Extension.ToUpper()))
                        sAttachmentName += blob.Extension;
                    }
                    // The renamed file stays in the folder the download went to.
                    string tmpAttachmentPath = Common.AssemblePath(System.IO.Path.GetDirectoryName(jnTransfer.FilePath), sAttachmentName);

                // Copy downloaded file to new name
                iNumAttachments++;
	              jnTransfer.MoveFile(tmpAttachmentPath);
	              // Every path gets a trailing '|', so two files give "c:\o\a.txt|c:\o\b.pdf|".
	              sFilePath += tmpAttachmentPath + "|";
                  }
              }
	            }
	          }
	        }
	      }
      }
      catch(Exception ex)
      {
	      // After an exception, the paths already collected are still returned.
	      System.Diagnostics.Trace.WriteLine(ex);
      }
      return sFilePath;
    }


    // Save the current groupwise item in a temp folder as an .eml file.
    public string Save()
    {
      string sExtension   = null;
      string sNewFileKey  = null;
      string sStoragePath = null;
      string sName        = null;
      
      try
      {
        if (Common.ActiveEnvironment != null)
        {
          sExtension = ".eml";
          JoinNowEnvironment oJNEnv = Common.ActiveEnvironment;

          if (!string.IsNullOrEmpty(sExtension))
          {
            // The file key is built from a fresh blob item key, so each save gets a new name.
            sNewFileKey = Common.Dorneno2Odma(Common.GetNewBlobItemKey(), oJNEnv, string.Empty, sExtension);

            if (!string.IsNullOrEmpty(sNewFileKey))
            {
              JoinNowFileTransfer jnTransfer = new JoinNowFileTransfer(sNewFileKey, true, Common.CurrentUser, oJNEnv);
              // Temp path may not be ready yet
              sStoragePath = jnTransfer.TempPath();

              // If the transfer has no temp path yet, this falls back to the system temp folder
              // plus the environment key.
              if (string.IsNullOrEmpty(sStoragePath))
              {
                sStoragePath = Path.Combine(Path.GetTempPath(), oJNEnv.EnvironmentKey);
              }
                                
              if (!Directory.Exists(sStoragePath))
              {
                try
                {
                  // A failure here is only traced. The save event still receives a path in a
                  // folder that may not exist.
                  Directory.CreateDirectory(sStoragePath);
                }
                catch (Exception ex)
                {
                  Trace.Write(ex);
                }
              }

              // Store complete path
              // Ask for event handler to store file in given folder
              sName = Common.Odma2Dorneno(sNewFileKey, oJNEnv);
              
              // For example, a name "123" in folder "C:\Temp\env" gives "C:\Temp\env\123.eml".
              sStoragePath = Path.Combine(sStoragePath, sName + sExtension);

              System.Diagnostics.Trace.WriteLine("Saving groupwise item to: " + sStoragePath);

              if (!string.IsNullOrEmpty(sStoragePath))
              {
                // Whether the mail is deleted after saving comes from the active user's
                // DeleteEmail setting.
                ProcessEventArgs oArgs = new ProcessEventArgs(sStoragePath, 0, Common.ActiveEnvironment.User.DeleteEmail);
                this.OnSaveMailItem(oArgs);
              }
            }
          }
        }
      }
      catch (Exception ex)  
      {
        Trace.Write(ex);
        sStoragePath = null;
      }

      // This returns null if no active environment is set or an error occurred. Otherwise the
      // path is returned even when the handler did not write the file.
      return sStoragePath;
    }

    // Save an attachment from current groupwise item
    public string SaveAttachmentJoinNow(int iAttachmentIndex)
    {
      string sFilePath = string.Empty;
      try {
              if (Common.ActiveEnvironment == null)
              {
                System.Diagnostics.Trace.WriteLine("Active environment is not set for outlook item.");
              }
            
              // An index of -1 means no attachment, and the method then returns an empty string.
              if (iAttachmentIndex != -1 && Common.ActiveEnvironment != null)
              {
                // The temp folder configured in the registry wins. An empty value falls back to
                // the system temp folder plus the environment key.
                sFilePath = Common.ActiveEnvironment.DornenoConfig(RegSettingKey.TempPath, string.Empty);
                // Try to use temp folder from reg config
                if (sFilePath.Length == 0)
                {
                  sFilePath = Path.Combine(Path.GetTempPath(), Common.ActiveEnvironment.EnvironmentKey);
                }
                
                if (!Directory.Exists(sFilePath))
                {
                  try
                  {
                    Directory.CreateDirectory(sFilePath);
                  }
                  catch (Exception ex)
                  {
                    Trace.Write(ex);
                  }
                }

                // The handler receives the folder and may overwrite FilePath with the saved file's
                // full path, which is then returned.
                ProcessEventArgs oArgs = new ProcessEventArgs(sFilePath, iAttachmentIndex, false);
                OnSaveAttachment(oArgs);
                sFilePath = oArgs.FilePath;
              }
      }
      catch(Exception ex)
      {
        System.Diagnostics.Trace.WriteLine(ex);
      }

      return sFilePath;
    }
  }

   public class ProcessEventArgs : EventArgs
   {
    public string FilePath           { get; set; }
    public int AttachmentNo          { get; set; }
    public bool DeleteMail           { get; set; }
    public ProcessEventArgs(string sFilePath, int iAttachmentNo, bool bDeleteMail)
    {
      this.FilePath = sFilePath;
      this.AttachmentNo= iAttachmentNo;
      this.DeleteMail= bDeleteMail;
    }
  }
}
