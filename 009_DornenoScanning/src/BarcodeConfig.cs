using System;
using System.Text.RegularExpressions;

namespace Dorneno.Scanning
{
    /// <summary>
    /// Settings of one barcode watcher (scan profile), stored as strings in a name/value
    /// collection as FaxConfig keeps them. A missing key returns the given default.
    /// </summary>
    public class BarcodeConfig
    {
        public virtual string InputPath
        {
            get { return GetWatcherVar("INPUT", string.Empty); }
            set { SetWatcherVar("INPUT", value); }
        }
        public virtual string OutputPath
        {
            get { return GetWatcherVar("OUTPUT", string.Empty); }
            set { SetWatcherVar("OUTPUT", value); }
        }
        public virtual string WorkPath
        {
            get { return GetWatcherVar("WORK", string.Empty); }
            set { SetWatcherVar("WORK", value); }
        }
        public bool IncludeSubDirectories
        {
            get { return GetWatcherVar("SUBDIRS", "0") == "1"; }
            set { SetWatcherVar("SUBDIRS", value ? "1" : "0"); }
        }
        public bool ScanForQrCodes
        {
            get { return GetWatcherVar("QRCODES", "0") == "1"; }
            set { SetWatcherVar("QRCODES", value ? "1" : "0"); }
        }
        public bool ImageDespeckle
        {
            get { return GetWatcherVar("DESPECKLE", "0") == "1"; }
            set { SetWatcherVar("DESPECKLE", value ? "1" : "0"); }
        }
        public bool IgnoreNonItemBarcodes
        {
            get { return GetWatcherVar("IGNORENONITEM", "0") == "1"; }
            set { SetWatcherVar("IGNORENONITEM", value ? "1" : "0"); }
        }
        /// <summary>
        /// How PDF pages are read for barcodes; null when not set.
        /// </summary>
        public string PdfRenderType
        {
            get { return m_nvProperties["PDFRENDER"]; }
            set { SetWatcherVar("PDFRENDER", value); }
        }
        /// <summary>
        /// A regular expression that a whole barcode value must match; empty takes every value.
        /// </summary>
        public string BarcodeMask
        {
            get { return GetWatcherVar("MASK", string.Empty); }
            set { SetWatcherVar("MASK", value); }
        }

        public bool IsValidBarcode(string sBarcode)
        {
            if (String.IsNullOrEmpty(sBarcode))
            {
                return false;
            }
            return BarcodeMask.Length == 0 || Regex.IsMatch(sBarcode, "^(?:" + BarcodeMask + ")$");
        }

        private System.Collections.Specialized.NameValueCollection m_nvProperties =
            new System.Collections.Specialized.NameValueCollection();

        private void SetWatcherVar(string sVariable, string sValue)
        {
            m_nvProperties[sVariable] = sValue;
        }
        private string GetWatcherVar(string sVariable, string sDefault)
        {
            string sValue = m_nvProperties[sVariable];
            if (sValue == null)
            {
                sValue = sDefault;
            }
            return sValue;
        }
    }
}
