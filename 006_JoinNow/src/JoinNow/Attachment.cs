namespace JoinNow
{
    /// <summary>One attachment of a mail item, numbered as the mail client numbers it.</summary>
    public class Attachment
    {
        public int OutlookItemNumber { get; set; }
        public int AttachmentNumber { get; set; }
        public string AttachmentName { get; set; }
        public bool IsEmbeddedImage { get; set; }
        public int Size { get; set; }
        public bool Selected { get; set; }
    }
}
