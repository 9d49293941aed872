using System;
using OutLkItem = Microsoft.Office.Interop.Outlook;

namespace AccessTools_NameSpace
{
    /// <summary>
    /// One face over the unrelated Outlook item types (mail, appointment, meeting, report). A
    /// member the wrapped type lacks answers from what that type has, or empty.
    /// </summary>
    public abstract class BaseMailItem
    {
        /// <summary>
        /// The save type is passed on to Outlook by its numeric value.
        /// </summary>
        public abstract void SaveAs(string sPath, JoinNow.OutlookItem.OlSaveAsType eType);

        /// <summary>
        /// Closes the item without saving changes.
        /// </summary>
        public abstract void Close();

        public abstract void Delete();

        /// <summary>
        /// Every subclass returns the wrapped item's own Attachments collection, so changes made
        /// through it act on the item itself.
        /// </summary>
        public abstract OutLkItem.Attachments Attachments { get; }

        public abstract string SenderEmailAddress { get; }

        public abstract string SenderEmailType { get; }

        public abstract string SenderName { get; }

        public abstract OutLkItem.Application Application { get; }

        /// <summary>
        /// May be null (the report wrapper returns null), so callers must check it before
        /// iterating.
        /// </summary>
        public abstract OutLkItem.Recipients Recipients { get; }

        public abstract string Body { get; }

        public abstract string HTMLBody { get; }

        public abstract string Subject { get; }

        /// <summary>
        /// With SentOn, this can be DateTime.MinValue for item types that have no such time, so
        /// callers get that value rather than an exception.
        /// </summary>
        public abstract DateTime ReceivedTime { get; }

        public abstract DateTime SentOn { get; }
    }

    public class OutlookMailItem : BaseMailItem
    {
        /// <summary>
        /// Set once by the constructor; every member reads through it.
        /// </summary>
        private readonly OutLkItem.MailItem m_Item;

        public OutlookMailItem(object oOutlookItem)
        {
            // The cast throws InvalidCastException when the object is not a MailItem, and nothing
            // here catches it.
            m_Item = (OutLkItem.MailItem)oOutlookItem;
        }

        public override void SaveAs(string sPath, JoinNow.OutlookItem.OlSaveAsType eType)
        {
            // The value is cast through int, so it carries over only where JoinNow's enum uses
            // Outlook's numbers; for example, a JoinNow value of 3 reaches Outlook as Outlook's
            // value 3, whatever that one means.
            m_Item.SaveAs(sPath, (OutLkItem.OlSaveAsType)(int)eType);
        }

        public override void Close()
        {
            // olDiscard drops unsaved changes, so Close after SaveAs leaves the saved file as it
            // was written.
            m_Item.Close(OutLkItem.OlInspectorClose.olDiscard);
        }

        public override void Delete()
        {
            m_Item.Delete();
        }

        public override OutLkItem.Attachments Attachments { get { return m_Item.Attachments; } }
        public override string SenderEmailAddress { get { return m_Item.SenderEmailAddress; } }
        public override string SenderEmailType { get { return m_Item.SenderEmailType; } }
        public override string SenderName { get { return m_Item.SenderName; } }
        public override OutLkItem.Application Application { get { return m_Item.Application; } }
        public override OutLkItem.Recipients Recipients { get { return m_Item.Recipients; } }
        public override string Body { get { return m_Item.Body; } }
        public override string HTMLBody { get { return m_Item.HTMLBody; } }
        public override string Subject { get { return m_Item.Subject; } }
        public override DateTime ReceivedTime { get { return m_Item.ReceivedTime; } }
        public override DateTime SentOn { get { return m_Item.SentOn; } }
    }

    /// <summary>
    /// An appointment has no sender, no HTML body and no sent or received time: the sender name
    /// is the organizer, the rest is empty (DateTime.MinValue for the times).
    /// </summary>
    public class OutlookAppointmentItem : BaseMailItem
    {
        private readonly OutLkItem.AppointmentItem m_Item;

        public OutlookAppointmentItem(object oOutlookItem)
        {
            // The cast throws InvalidCastException for anything but an AppointmentItem, so the
            // caller must choose this wrapper by the item's type.
            m_Item = (OutLkItem.AppointmentItem)oOutlookItem;
        }

        /// <summary>
        /// Called once the appointment has been stored as an archive item; it only records (traces)
        /// which item key and file the appointment went to.
        /// </summary>
        public void SaveAppointmentDetails(string sItemKey, string sPath)
        {
            // Writes to Trace only, so nothing is recorded unless a trace listener is attached;
            // the key and path are not checked.
            System.Diagnostics.Trace.WriteLine(string.Format("Appointment \"{0}\" saved as item {1}: {2}", m_Item.Subject, sItemKey, sPath));
        }

        public override void SaveAs(string sPath, JoinNow.OutlookItem.OlSaveAsType eType)
        {
            // The save type maps to Outlook by number, as in the mail wrapper.
            m_Item.SaveAs(sPath, (OutLkItem.OlSaveAsType)(int)eType);
        }

        public override void Close()
        {
            m_Item.Close(OutLkItem.OlInspectorClose.olDiscard);
        }

        public override void Delete()
        {
            m_Item.Delete();
        }

        public override OutLkItem.Attachments Attachments { get { return m_Item.Attachments; } }
        /// <summary>
        /// Empty strings, not null, so callers can compare or concatenate without a null check.
        /// </summary>
        public override string SenderEmailAddress { get { return string.Empty; } }
        public override string SenderEmailType { get { return string.Empty; } }
        /// <summary>
        /// The organizer takes the sender's place, so a list of senders still shows a name for
        /// appointments.
        /// </summary>
        public override string SenderName { get { return m_Item.Organizer; } }
        public override OutLkItem.Application Application { get { return m_Item.Application; } }
        public override OutLkItem.Recipients Recipients { get { return m_Item.Recipients; } }
        public override string Body { get { return m_Item.Body; } }
        public override string HTMLBody { get { return string.Empty; } }
        public override string Subject { get { return m_Item.Subject; } }
        /// <summary>
        /// DateTime.MinValue marks "no time"; callers that sort by date will put appointments
        /// first.
        /// </summary>
        public override DateTime ReceivedTime { get { return DateTime.MinValue; } }
        public override DateTime SentOn { get { return DateTime.MinValue; } }
    }

    /// <summary>
    /// A meeting request has no HTML body; that answer is empty.
    /// </summary>
    public class OutlookMeetingItem : BaseMailItem
    {
        private readonly OutLkItem.MeetingItem m_Item;

        public OutlookMeetingItem(object oOutlookItem)
        {
            // The cast throws InvalidCastException for anything but a MeetingItem.
            m_Item = (OutLkItem.MeetingItem)oOutlookItem;
        }

        public override void SaveAs(string sPath, JoinNow.OutlookItem.OlSaveAsType eType)
        {
            m_Item.SaveAs(sPath, (OutLkItem.OlSaveAsType)(int)eType);
        }

        public override void Close()
        {
            m_Item.Close(OutLkItem.OlInspectorClose.olDiscard);
        }

        public override void Delete()
        {
            m_Item.Delete();
        }

        public override OutLkItem.Attachments Attachments { get { return m_Item.Attachments; } }
        /// <summary>
        /// Unlike appointments, meeting requests carry a real sender and real sent and received
        /// times, so these members forward them.
        /// </summary>
        public override string SenderEmailAddress { get { return m_Item.SenderEmailAddress; } }
        public override string SenderEmailType { get { return m_Item.SenderEmailType; } }
        public override string SenderName { get { return m_Item.SenderName; } }
        public override OutLkItem.Application Application { get { return m_Item.Application; } }
        public override OutLkItem.Recipients Recipients { get { return m_Item.Recipients; } }
        public override string Body { get { return m_Item.Body; } }
        public override string HTMLBody { get { return string.Empty; } }
        public override string Subject { get { return m_Item.Subject; } }
        public override DateTime ReceivedTime { get { return m_Item.ReceivedTime; } }
        public override DateTime SentOn { get { return m_Item.SentOn; } }
    }

    /// <summary>
    /// A report has no sender, no recipients, no HTML body and no sent or received time: those
    /// answers are empty (null Recipients, DateTime.MinValue for the times).
    /// </summary>
    public class OutlookReportItem : BaseMailItem
    {
        private readonly OutLkItem.ReportItem m_Item;

        public OutlookReportItem(object oOutlookItem)
        {
            // The cast throws InvalidCastException for anything but a ReportItem.
            m_Item = (OutLkItem.ReportItem)oOutlookItem;
        }

        public override void SaveAs(string sPath, JoinNow.OutlookItem.OlSaveAsType eType)
        {
            m_Item.SaveAs(sPath, (OutLkItem.OlSaveAsType)(int)eType);
        }

        public override void Close()
        {
            m_Item.Close(OutLkItem.OlInspectorClose.olDiscard);
        }

        public override void Delete()
        {
            m_Item.Delete();
        }

        public override OutLkItem.Attachments Attachments { get { return m_Item.Attachments; } }
        /// <summary>
        /// The sender members return empty strings here, so code that groups items by sender puts
        /// all reports under one empty sender.
        /// </summary>
        public override string SenderEmailAddress { get { return string.Empty; } }
        public override string SenderEmailType { get { return string.Empty; } }
        public override string SenderName { get { return string.Empty; } }
        public override OutLkItem.Application Application { get { return m_Item.Application; } }
        /// <summary>
        /// Null rather than an empty collection; a foreach over it would throw
        /// NullReferenceException.
        /// </summary>
        public override OutLkItem.Recipients Recipients { get { return null; } }
        public override string Body { get { return m_Item.Body; } }
        public override string HTMLBody { get { return string.Empty; } }
        public override string Subject { get { return m_Item.Subject; } }
        /// <summary>
        /// DateTime.MinValue, as for appointments, because a report has no received or sent time
        /// here.
        /// </summary>
        public override DateTime ReceivedTime { get { return DateTime.MinValue; } }
        public override DateTime SentOn { get { return DateTime.MinValue; } }
    }
}
