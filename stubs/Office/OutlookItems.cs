// Stand-in for the Office object model (no host program): Microsoft.Office.Interop.Outlook items.
// Items live in memory. SaveAs writes a MIME-like text file for every save type; there is no .msg writer.
using System;
using System.IO;
using System.Text;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// What the mail, meeting, appointment and report items have alike; each of them stays its own
    /// type, as in Outlook, where they are unrelated.
    /// </summary>
    public abstract class MessageItem : IFolderItem
    {
        protected MessageItem(Application application, bool bHasRecipients)
        {
            Application = application;
            if (bHasRecipients)
                Recipients = new Recipients(application == null ? null : application.Session);
            Attachments = new Attachments();
        }

        public Application Application { get; }
        public string Subject { get; set; } = string.Empty;
        public string Body { get; set; } = string.Empty;
        public Recipients Recipients { get; }
        public Attachments Attachments { get; }

        /// <summary>Closes the item's inspector, if one is open; the item stays as it is.</summary>
        public void Close(OlInspectorClose SaveMode)
        {
            if (Application != null)
                Application.Inspectors.Close(this);
        }

        public void Delete()
        {
            MAPIFolder.DeleteItem(this, Application);
        }

        /// <summary>Moves the item into the folder (out of the one it is in) and returns it.</summary>
        public object Move(MAPIFolder DestFldr)
        {
            IFolderItem oItem = this;
            if (oItem.Parent != null)
                oItem.Parent.Items.Remove(this);
            DestFldr.Items.Add(this);
            return this;
        }

        MAPIFolder IFolderItem.Parent { get; set; }
    }

    public class MailItem : MessageItem
    {
        public MailItem(Application application = null) : base(application, true)
        {
        }

        public string HTMLBody { get; set; } = string.Empty;
        public string SenderName { get; set; } = string.Empty;
        public string SenderEmailAddress { get; set; } = string.Empty;
        /// <summary>"SMTP" or "EX" in a live session; empty until set.</summary>
        public string SenderEmailType { get; set; } = string.Empty;
        public DateTime ReceivedTime { get; set; }
        public DateTime SentOn { get; set; }
        public bool Sent { get; private set; }
        public DateTime LastModificationTime { get; private set; }

        /// <summary>The names of the To recipients, joined by "; ".</summary>
        public string To
        {
            get
            {
                System.Collections.Generic.List<string> lstNames = new System.Collections.Generic.List<string>();
                foreach (Recipient oRecipient in Recipients)
                {
                    if (oRecipient.Type == 1)
                        lstNames.Add(oRecipient.Name);
                }
                return string.Join("; ", lstNames);
            }
        }

        /// <summary>Opens the mail in an inspector of its application.</summary>
        public void Display()
        {
            Application.Inspectors.Open(this);
        }

        /// <summary>Stamps the modification time; a mail in no folder yet goes to Drafts.</summary>
        public void Save()
        {
            LastModificationTime = DateTime.Now;
            if (((IFolderItem)this).Parent == null && Application != null)
                Move(Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderDrafts));
        }

        /// <summary>
        /// There is no mail server: sending marks the mail sent now, moves it to Sent Items and
        /// closes its inspector.
        /// </summary>
        public void Send()
        {
            Sent = true;
            SentOn = DateTime.Now;
            LastModificationTime = SentOn;
            Move(Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail));
            Close(OlInspectorClose.olSave);
        }

        public void SaveAs(string Path, OlSaveAsType Type)
        {
            MessageFile.Write(Path, MessageFile.Mailbox(SenderName, SenderEmailAddress), Recipients, Subject, SentOn, Body, HTMLBody, Attachments);
        }
    }

    public class MeetingItem : MessageItem
    {
        public MeetingItem(Application application = null) : base(application, true)
        {
        }

        public string SenderName { get; set; } = string.Empty;
        public string SenderEmailAddress { get; set; } = string.Empty;
        public string SenderEmailType { get; set; } = string.Empty;
        public DateTime ReceivedTime { get; set; }
        public DateTime SentOn { get; set; }

        public void SaveAs(string Path, OlSaveAsType Type)
        {
            MessageFile.Write(Path, MessageFile.Mailbox(SenderName, SenderEmailAddress), Recipients, Subject, SentOn, Body, null, Attachments);
        }
    }

    public class AppointmentItem : MessageItem
    {
        public AppointmentItem(Application application = null) : base(application, true)
        {
        }

        /// <summary>The organizer's display name.</summary>
        public string Organizer { get; set; } = string.Empty;

        public void SaveAs(string Path, OlSaveAsType Type)
        {
            MessageFile.Write(Path, Organizer, Recipients, Subject, DateTime.MinValue, Body, null, Attachments);
        }
    }

    /// <summary>A delivery or read report: it has no sender and no recipients of its own.</summary>
    public class ReportItem : MessageItem
    {
        public ReportItem(Application application = null) : base(application, false)
        {
        }

        public void SaveAs(string Path, OlSaveAsType Type)
        {
            MessageFile.Write(Path, null, null, Subject, DateTime.MinValue, Body, null, Attachments);
        }
    }

    public class ContactItem : IFolderItem
    {
        private readonly Application m_Application;

        public ContactItem(Application application = null)
        {
            m_Application = application;
        }

        public string FullName { get; set; } = string.Empty;
        public string Email1Address { get; set; } = string.Empty;

        /// <summary>"FullName (Email1Address)", or whichever of the two is set.</summary>
        public string Email1DisplayName
        {
            get
            {
                if (FullName.Length == 0)
                    return Email1Address;
                if (Email1Address.Length == 0)
                    return FullName;
                return FullName + " (" + Email1Address + ")";
            }
        }

        /// <summary>Stores a new contact in the Contacts folder of the application's session.</summary>
        public void Save()
        {
            IFolderItem oItem = this;
            if (oItem.Parent == null && m_Application != null)
            {
                m_Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderContacts).Items.Add(this);
            }
        }

        public void Delete()
        {
            MAPIFolder.DeleteItem(this, m_Application);
        }

        MAPIFolder IFolderItem.Parent { get; set; }

        /// <summary>A contact's subject is its full name.</summary>
        string IFolderItem.Subject
        {
            get { return FullName; }
        }
    }

    /// <summary>Writes an item as a MIME-like text file: headers, text parts, attachments in base64.</summary>
    internal static class MessageFile
    {
        private const string CRLF = "\r\n";

        internal static string Mailbox(string sName, string sAddress)
        {
            if (string.IsNullOrEmpty(sAddress) || sAddress == sName)
                return sName;
            if (string.IsNullOrEmpty(sName))
                return sAddress;
            return sName + " <" + sAddress + ">";
        }

        internal static void Write(string sPath, string sFrom, Recipients oRecipients, string sSubject, DateTime dtSent, string sBody, string sHtmlBody, Attachments oAttachments)
        {
            string sBoundary = "=_part_" + Guid.NewGuid().ToString("N");
            StringBuilder sb = new StringBuilder();

            if (!string.IsNullOrEmpty(sFrom))
                sb.Append("From: ").Append(sFrom).Append(CRLF);
            if (oRecipients != null)
            {
                AppendRecipients(sb, "To", oRecipients, 1);
                AppendRecipients(sb, "Cc", oRecipients, 2);
            }
            sb.Append("Subject: ").Append(sSubject).Append(CRLF);
            if (dtSent != DateTime.MinValue)
                sb.Append("Date: ").Append(dtSent.ToUniversalTime().ToString("r")).Append(CRLF);
            sb.Append("MIME-Version: 1.0").Append(CRLF);
            sb.Append("Content-Type: multipart/mixed; boundary=\"").Append(sBoundary).Append("\"").Append(CRLF);
            sb.Append(CRLF);

            if (!string.IsNullOrEmpty(sBody))
                AppendText(sb, sBoundary, "text/plain", sBody);
            if (!string.IsNullOrEmpty(sHtmlBody))
                AppendText(sb, sBoundary, "text/html", sHtmlBody);

            for (int i = 1; i <= oAttachments.Count; i++)
            {
                Attachment oAttachment = oAttachments[i];
                sb.Append("--").Append(sBoundary).Append(CRLF);
                sb.Append("Content-Type: application/octet-stream; name=\"").Append(oAttachment.FileName).Append("\"").Append(CRLF);
                sb.Append("Content-Disposition: attachment; filename=\"").Append(oAttachment.FileName).Append("\"").Append(CRLF);
                sb.Append("Content-Transfer-Encoding: base64").Append(CRLF);
                sb.Append(CRLF);
                sb.Append(Convert.ToBase64String(oAttachment.Content, Base64FormattingOptions.InsertLineBreaks)).Append(CRLF);
            }
            sb.Append("--").Append(sBoundary).Append("--").Append(CRLF);

            File.WriteAllText(sPath, sb.ToString(), new UTF8Encoding(false));
        }

        private static void AppendRecipients(StringBuilder sb, string sHeader, Recipients oRecipients, int iType)
        {
            StringBuilder sbList = new StringBuilder();
            foreach (Recipient oRecipient in oRecipients)
            {
                if (oRecipient.Type != iType)
                    continue;
                if (sbList.Length > 0)
                    sbList.Append(", ");
                sbList.Append(Mailbox(oRecipient.Name, oRecipient.Address));
            }
            if (sbList.Length > 0)
                sb.Append(sHeader).Append(": ").Append(sbList).Append(CRLF);
        }

        private static void AppendText(StringBuilder sb, string sBoundary, string sContentType, string sText)
        {
            sb.Append("--").Append(sBoundary).Append(CRLF);
            sb.Append("Content-Type: ").Append(sContentType).Append("; charset=utf-8").Append(CRLF);
            sb.Append("Content-Transfer-Encoding: 8bit").Append(CRLF);
            sb.Append(CRLF);
            sb.Append(sText).Append(CRLF);
        }
    }
}
