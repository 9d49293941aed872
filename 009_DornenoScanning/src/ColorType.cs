namespace Dorneno.Scanning
{
    /// <summary>
    /// How a page is stored and written: bitonal, gray or colour bitmap, or a page of a PDF.
    /// </summary>
    public enum ColorType
    {
        Invalid,
        Auto,
        Bitone,
        Gray,
        Color,
        Pdf
    }
}
