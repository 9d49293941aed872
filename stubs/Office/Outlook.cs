// Stand-in for the Office object model (no host program): Microsoft.Office.Interop.Outlook session side.
// There is no mail store and no Exchange server: folders, recipients and attachments live in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;

namespace Microsoft.Office.Interop.Outlook
{
    public enum OlItemType
    {
        olMailItem = 0,
        olAppointmentItem = 1,
        olContactItem = 2,
    }

    public enum OlDefaultFolders
    {
        olFolderDeletedItems = 3,
        olFolderSentMail = 5,
        olFolderInbox = 6,
        olFolderContacts = 10,
        olFolderDrafts = 16,
    }

    public enum OlEditorType
    {
        olEditorText = 1,
        olEditorHTML = 2,
        olEditorWord = 4,
    }

    public enum OlSaveAsType
    {
        olMSG = 3,
    }

    public enum OlInspectorClose
    {
        olSave = 0,
        olDiscard = 1,
        olPromptForSave = 2,
    }

    public enum OlAttachmentType
    {
        olByValue = 1,
    }

    public enum OlAddressEntryUserType
    {
        olExchangeUserAddressEntry = 0,
        olExchangeDistributionListAddressEntry = 1,
        olExchangeRemoteUserAddressEntry = 5,
        olSmtpAddressEntry = 30,
    }

    public delegate void ApplicationEvents_11_QuitEventHandler();

    /// <summary>The events of the application (of these only Quit).</summary>
    public interface ApplicationEvents_11_Event
    {
        event ApplicationEvents_11_QuitEventHandler Quit;
    }

    [System.Runtime.InteropServices.ProgId("Outlook.Application")]
    public class Application : ApplicationEvents_11_Event
    {
        private Explorer m_Explorer;
        private ApplicationEvents_11_QuitEventHandler m_Quit;

        public Application()
        {
            Session = new NameSpace();
            Inspectors = new Inspectors();
        }

        public NameSpace Session { get; }

        /// <summary>The open item windows; opening one (MailItem.Display) raises NewInspector.</summary>
        public Inspectors Inspectors { get; }

        /// <summary>Outlook 2007, in English.</summary>
        public string Version { get; } = "12.0.0.6423";

        public Microsoft.Office.Core.LanguageSettings LanguageSettings { get; } = new Microsoft.Office.Core.LanguageSettings();

        public string Name { get; } = "Outlook";

        event ApplicationEvents_11_QuitEventHandler ApplicationEvents_11_Event.Quit
        {
            add { m_Quit += value; }
            remove { m_Quit -= value; }
        }

        /// <summary>Outlook closes: raises Quit.</summary>
        public void Quit()
        {
            m_Quit?.Invoke();
        }

        public object CreateItem(OlItemType ItemType)
        {
            switch (ItemType)
            {
                case OlItemType.olMailItem:
                    return new MailItem(this);
                case OlItemType.olAppointmentItem:
                    return new AppointmentItem(this);
                case OlItemType.olContactItem:
                    return new ContactItem(this);
            }
            throw new ArgumentOutOfRangeException("ItemType", ItemType, "This item type cannot be created.");
        }

        /// <summary>The one explorer of the session; it starts on the Inbox.</summary>
        public Explorer ActiveExplorer()
        {
            if (m_Explorer == null)
            {
                m_Explorer = new Explorer(Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox));
            }
            return m_Explorer;
        }

        /// <summary>The inspector opened last of those still open, or null.</summary>
        public Inspector ActiveInspector()
        {
            return Inspectors.Active;
        }

        /// <summary>The active inspector, else the explorer.</summary>
        public object ActiveWindow()
        {
            return (object)ActiveInspector() ?? ActiveExplorer();
        }
    }

    public class NameSpace
    {
        private readonly Dictionary<OlDefaultFolders, MAPIFolder> m_Folders = new Dictionary<OlDefaultFolders, MAPIFolder>();

        internal NameSpace()
        {
        }

        public Recipient CreateRecipient(string RecipientName)
        {
            return new Recipient(RecipientName);
        }

        public MAPIFolder GetDefaultFolder(OlDefaultFolders FolderType)
        {
            MAPIFolder oFolder;
            if (!m_Folders.TryGetValue(FolderType, out oFolder))
            {
                string sName;
                switch (FolderType)
                {
                    case OlDefaultFolders.olFolderDeletedItems: sName = "Deleted Items"; break;
                    case OlDefaultFolders.olFolderSentMail: sName = "Sent Items"; break;
                    case OlDefaultFolders.olFolderInbox: sName = "Inbox"; break;
                    case OlDefaultFolders.olFolderContacts: sName = "Contacts"; break;
                    case OlDefaultFolders.olFolderDrafts: sName = "Drafts"; break;
                    default: throw new ArgumentOutOfRangeException("FolderType", FolderType, "There is no such default folder.");
                }
                oFolder = new MAPIFolder(this, sName);
                m_Folders.Add(FolderType, oFolder);
            }
            return oFolder;
        }
    }

    public class Explorer
    {
        internal Explorer(MAPIFolder oFolder)
        {
            CurrentFolder = oFolder;
            CommandBars = new Microsoft.Office.Core.CommandBars(400);
            Selection = new Selection();
        }

        public MAPIFolder CurrentFolder { get; set; }

        public Microsoft.Office.Core.CommandBars CommandBars { get; }

        /// <summary>The items the user selected in the current folder, as AddToSelection made it.</summary>
        public Selection Selection { get; }

        public void AddToSelection(object Item)
        {
            Selection.m_lstItems.Add(Item);
        }

        public void ClearSelection()
        {
            Selection.m_lstItems.Clear();
        }
    }

    /// <summary>Selected items, numbered from 1.</summary>
    public class Selection
    {
        internal readonly List<object> m_lstItems = new List<object>();

        internal Selection()
        {
        }

        public int Count
        {
            get { return m_lstItems.Count; }
        }

        public object this[int Index]
        {
            get { return m_lstItems[Index - 1]; }
        }
    }

    public delegate void InspectorsEvents_NewInspectorEventHandler(Inspector Inspector);

    public class Inspectors
    {
        private readonly List<Inspector> m_lstInspectors = new List<Inspector>();

        internal Inspectors()
        {
        }

        public event InspectorsEvents_NewInspectorEventHandler NewInspector;

        internal Inspector Active
        {
            get { return m_lstInspectors.Count == 0 ? null : m_lstInspectors[m_lstInspectors.Count - 1]; }
        }

        /// <summary>Opens a window on the item, or brings its open one to the front.</summary>
        internal void Open(MailItem oItem)
        {
            Inspector oInspector = m_lstInspectors.Find(i => i.CurrentItem == oItem);
            if (oInspector != null)
            {
                m_lstInspectors.Remove(oInspector);
                m_lstInspectors.Add(oInspector);
                return;
            }
            oInspector = new Inspector(oItem);
            m_lstInspectors.Add(oInspector);
            NewInspector?.Invoke(oInspector);
        }

        internal void Close(object oItem)
        {
            m_lstInspectors.RemoveAll(i => i.CurrentItem == oItem);
        }
    }

    /// <summary>The window of one open mail, with its own Standard toolbar.</summary>
    public class Inspector
    {
        internal Inspector(MailItem oItem)
        {
            CurrentItem = oItem;
            CommandBars = new Microsoft.Office.Core.CommandBars(300);
        }

        public object CurrentItem { get; }

        public Microsoft.Office.Core.CommandBars CommandBars { get; }

        /// <summary>"Subject - Message (HTML)", or "Untitled - Message (Plain Text)" for a new plain mail.</summary>
        public string Caption
        {
            get
            {
                MailItem oItem = (MailItem)CurrentItem;
                return (oItem.Subject.Length == 0 ? "Untitled" : oItem.Subject) + " - Message (" + (EditorType == OlEditorType.olEditorHTML ? "HTML" : "Plain Text") + ")";
            }
        }

        /// <summary>HTML for a mail with an HTML body, else plain text; Word is never the editor here.</summary>
        public OlEditorType EditorType
        {
            get { return ((MailItem)CurrentItem).HTMLBody.Length > 0 ? OlEditorType.olEditorHTML : OlEditorType.olEditorText; }
        }
    }

    /// <summary>What a folder needs to know of the items it holds.</summary>
    internal interface IFolderItem
    {
        MAPIFolder Parent { get; set; }
        string Subject { get; }
    }

    public class MAPIFolder
    {
        internal MAPIFolder(NameSpace oSession, string sName)
        {
            Session = oSession;
            Name = sName;
            Items = new Items(this);
        }

        public string Name { get; set; }

        public NameSpace Session { get; }

        public Items Items { get; }

        /// <summary>
        /// Moves an item to Deleted Items of the application's session; an item already there, or
        /// one without an application, is dropped for good.
        /// </summary>
        internal static void DeleteItem(IFolderItem oItem, Application oApplication)
        {
            MAPIFolder oFrom = oItem.Parent;
            if (oFrom != null)
            {
                oFrom.Items.Remove(oItem);
            }

            if (oApplication != null)
            {
                MAPIFolder oDeletedItems = oApplication.Session.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems);
                if (oFrom != oDeletedItems)
                {
                    oDeletedItems.Items.Add(oItem);
                }
            }
        }
    }

    public class Items
    {
        private const string SUBJECTFILTER = "[Subject]";
        private readonly MAPIFolder m_Folder;
        private readonly List<IFolderItem> m_lstItems = new List<IFolderItem>();

        internal Items(MAPIFolder oFolder)
        {
            m_Folder = oFolder;
        }

        public int Count
        {
            get { return m_lstItems.Count; }
        }

        /// <summary>The item added first, or null when the folder is empty.</summary>
        public object GetFirst()
        {
            return m_lstItems.Count == 0 ? null : m_lstItems[0];
        }

        /// <summary>The item added last, or null when the folder is empty.</summary>
        public object GetLast()
        {
            return m_lstItems.Count == 0 ? null : m_lstItems[m_lstItems.Count - 1];
        }

        /// <summary>
        /// Returns the first item whose subject equals the value, ignoring case, or null. Only
        /// filters of the form [Subject]=value (the value optionally quoted) are understood.
        /// </summary>
        public object Find(string Filter)
        {
            string sFilter = (Filter ?? string.Empty).Trim();
            if (!sFilter.StartsWith(SUBJECTFILTER, StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException("Only [Subject]=value filters are understood.", "Filter");
            }

            string sRest = sFilter.Substring(SUBJECTFILTER.Length).TrimStart();
            if (!sRest.StartsWith("="))
            {
                throw new ArgumentException("Only [Subject]=value filters are understood.", "Filter");
            }

            string sValue = sRest.Substring(1).Trim();
            if (sValue.Length >= 2 && (sValue[0] == '\'' || sValue[0] == '"') && sValue[sValue.Length - 1] == sValue[0])
            {
                sValue = sValue.Substring(1, sValue.Length - 2);
            }

            return m_lstItems.Find(i => string.Equals(i.Subject, sValue, StringComparison.OrdinalIgnoreCase));
        }

        internal void Add(IFolderItem oItem)
        {
            m_lstItems.Add(oItem);
            oItem.Parent = m_Folder;
        }

        internal void Remove(IFolderItem oItem)
        {
            m_lstItems.Remove(oItem);
            oItem.Parent = null;
        }
    }

    public class Recipients : IEnumerable
    {
        private readonly List<Recipient> m_lstRecipients = new List<Recipient>();

        internal Recipients(NameSpace oSession)
        {
            Session = oSession;
        }

        /// <summary>The session of the item's application; null for an item made without one.</summary>
        public NameSpace Session { get; }

        /// <summary>Adds a To recipient; the name is also its address.</summary>
        public Recipient Add(string Name)
        {
            Recipient oRecipient = new Recipient(Name);
            m_lstRecipients.Add(oRecipient);
            return oRecipient;
        }

        public IEnumerator GetEnumerator()
        {
            return m_lstRecipients.GetEnumerator();
        }
    }

    public class Recipient
    {
        internal Recipient(string sName)
        {
            Name = sName ?? string.Empty;
            Address = Name;
            Type = 1;
        }

        public string Name { get; }

        public string Address { get; }

        /// <summary>1 = To, 2 = CC (for appointments 1 = required, 2 = optional).</summary>
        public int Type { get; set; }

        /// <summary>Null until Resolve succeeds.</summary>
        public AddressEntry AddressEntry { get; private set; }

        /// <summary>Only an address with an '@' resolves, to an SMTP entry.</summary>
        public bool Resolve()
        {
            if (Address.IndexOf('@') < 0)
            {
                return false;
            }
            AddressEntry = new AddressEntry(Address, OlAddressEntryUserType.olSmtpAddressEntry);
            return true;
        }
    }

    public class AddressEntry
    {
        internal AddressEntry(string sAddress, OlAddressEntryUserType eType)
        {
            Address = sAddress;
            AddressEntryUserType = eType;
        }

        public string Address { get; }

        public OlAddressEntryUserType AddressEntryUserType { get; }

        /// <summary>Null unless the entry is an Exchange user.</summary>
        public ExchangeUser GetExchangeUser()
        {
            if (AddressEntryUserType == OlAddressEntryUserType.olExchangeUserAddressEntry || AddressEntryUserType == OlAddressEntryUserType.olExchangeRemoteUserAddressEntry)
            {
                return new ExchangeUser(Address);
            }
            return null;
        }

        /// <summary>Null unless the entry is an Exchange distribution list.</summary>
        public ExchangeDistributionList GetExchangeDistributionList()
        {
            if (AddressEntryUserType == OlAddressEntryUserType.olExchangeDistributionListAddressEntry)
            {
                return new ExchangeDistributionList(Address);
            }
            return null;
        }
    }

    public class ExchangeUser
    {
        internal ExchangeUser(string sPrimarySmtpAddress)
        {
            PrimarySmtpAddress = sPrimarySmtpAddress;
        }

        public string PrimarySmtpAddress { get; }
    }

    public class ExchangeDistributionList
    {
        internal ExchangeDistributionList(string sPrimarySmtpAddress)
        {
            PrimarySmtpAddress = sPrimarySmtpAddress;
        }

        public string PrimarySmtpAddress { get; }
    }

    /// <summary>Attachments of one item, numbered from 1.</summary>
    public class Attachments
    {
        private readonly List<Attachment> m_lstAttachments = new List<Attachment>();

        internal Attachments()
        {
        }

        public int Count
        {
            get { return m_lstAttachments.Count; }
        }

        /// <summary>Throws ArgumentOutOfRangeException outside 1..Count.</summary>
        public Attachment this[int Index]
        {
            get { return m_lstAttachments[Index - 1]; }
        }

        /// <summary>
        /// Copies the file's content now, whatever the type. Position (where the body shows the
        /// attachment) is not kept: there is no rendered body.
        /// </summary>
        public Attachment Add(string Source, OlAttachmentType Type = OlAttachmentType.olByValue, int Position = 0, string DisplayName = null)
        {
            byte[] abContent = File.ReadAllBytes(Source);
            string sFileName = Path.GetFileName(Source);
            Attachment oAttachment = new Attachment(sFileName, string.IsNullOrEmpty(DisplayName) ? sFileName : DisplayName, abContent);
            m_lstAttachments.Add(oAttachment);
            return oAttachment;
        }
    }

    public class Attachment
    {
        private readonly byte[] m_abContent;

        internal Attachment(string sFileName, string sDisplayName, byte[] abContent)
        {
            FileName = sFileName;
            DisplayName = sDisplayName;
            m_abContent = abContent;
            PropertyAccessor = new PropertyAccessor();
        }

        public string FileName { get; }

        public string DisplayName { get; }

        /// <summary>The length of the content in bytes.</summary>
        public int Size
        {
            get { return m_abContent.Length; }
        }

        public PropertyAccessor PropertyAccessor { get; }

        public void SaveAsFile(string Path)
        {
            File.WriteAllBytes(Path, m_abContent);
        }

        internal byte[] Content
        {
            get { return m_abContent; }
        }
    }

    /// <summary>Named properties of an attachment, kept by schema name.</summary>
    public class PropertyAccessor
    {
        private readonly Dictionary<string, object> m_Properties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        internal PropertyAccessor()
        {
        }

        /// <summary>The stored value, or an empty string when none is stored.</summary>
        public object GetProperty(string SchemaName)
        {
            object oValue;
            return m_Properties.TryGetValue(SchemaName, out oValue) ? oValue : string.Empty;
        }

        public void SetProperty(string SchemaName, object Value)
        {
            m_Properties[SchemaName] = Value;
        }
    }
}
