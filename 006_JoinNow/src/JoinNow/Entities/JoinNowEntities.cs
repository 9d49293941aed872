using System.Collections.Generic;

namespace JoinNow.Entities
{
    /// <summary>
    /// The program that asked for the main form. The callers name the Office hosts and mail
    /// clients in one spelling and the save engine in another; both name the same values.
    /// </summary>
    public enum JoinNowAppType
    {
        Unknown = 0,
        MICROSOFT_WORD = 1,
        MICROSOFT_EXCEL = 2,
        Excel = MICROSOFT_EXCEL,
        PowerPoint = 3,
        OUTLOOK = 4,
        Outlook = OUTLOOK,
        GROUPWISE = 5,
        Groupwise = GROUPWISE,
        WINDOWS_EXPLORER = 6,
        LIBRE_OFFICE = 7,
    }

    /// <summary>What the main form is opened for: to save (attach) or to select.</summary>
    public enum JoinNowAppMode
    {
        OutlookAttachment,
        SingleSelect,
        CollapsedSelectForm,
        CollapsedActionForm,
        Save,
        New,
    }

    public enum MailBoxType
    {
        PersonalMailBox,
    }

    public enum FileSaveMode
    {
        NEW_DOCUMENTS,
        VERSION_FOR_SELECTED_DOC,
    }

    /// <summary>Values match Outlook's recipient types (olTo, olCC).</summary>
    public enum EmailRecipientType
    {
        TOEmail = 1,
        CCEmail = 2,
    }

    /// <summary>
    /// One file to be saved: a local file in FullFilePath, or an ODMA key in FileODMAKey, with the
    /// blob key it is stored under.
    /// </summary>
    public class JoinNowFileMetaData
    {
        public string FullFilePath { get; set; }
        public string FileODMAKey { get; set; }
        public string BlobKey { get; set; }
        public string FileFormat { get; set; }
        public IDictionary<string, object> FileProperties { get; set; }

        public override string ToString()
        {
            return string.Format("{0} [{1}]", string.IsNullOrEmpty(FullFilePath) ? FileODMAKey : FullFilePath, BlobKey);
        }
    }

    public class JoinNowSaveFileResponse
    {
        public string FileKey { get; set; }
        public string OdmaFileKey { get; set; }
        public int DialogResult { get; set; }
        public string LocalFilePath { get; set; }
    }

    public class JoinNowOpenFileResponse
    {
        public int DialogResult { get; set; }
        public string LocalFilePath { get; set; }
        public string DocId { get; set; }
    }

    /// <summary>A stored file picked in the web page.</summary>
    public class JoinBlob
    {
        public string FileKey { get; set; }
        public string FileName { get; set; }
        public string ChangedName { get; set; }
        public string Extension { get; set; }
        public bool Selected { get; set; }
    }

    /// <summary>The user's personal settings as the server hands them out (XML).</summary>
    public class JoinNowRegistryData
    {
    }
}
