namespace Dorneno.Scanning
{
    /// <summary>
    /// Output settings for colour pages, shared by the process.
    /// </summary>
    public class JPEGSettings
    {
        private static JPEGSettings m_oSettings = new JPEGSettings();

        /// <summary>
        /// Non-bitonal pages are written as colour (JPEG compressed) pages, otherwise as gray ones.
        /// </summary>
        public bool UseJPEGCompression { get; set; }

        public static JPEGSettings GetSettings()
        {
            return m_oSettings;
        }
    }
}
