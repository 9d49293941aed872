/*
 * Collects scan counters (scans, pages, barcode and total milliseconds) that callers sum with
 * Update, copy with Clone and reset with Clear. The two averages are derived on each read.
 */
namespace Dorneno.Scanning
{
    public class PerfStat
    {
        public int Scans;
        public int Pages;
        public int BarcodeTimeMs;

        public int TotalTimeMs;

        public int AveragePerPageBarcodeTimeMs
        {
            get
            {
                // Zero pages yield 0 instead of dividing by zero; integer division drops the
                // remainder, e.g. 1050 ms over 4 pages gives 262.
                if (Pages > 0)
                {
                    return BarcodeTimeMs / Pages;
                }
                return 0;
            }
        }

        public int AveragePerPageTotalTimeMs
        {
            get
            {
                if (Pages > 0)
                {
                    return TotalTimeMs / Pages;
                }
                return 0;
            }
        }

        /// <summary>
        /// Adds the other instance's counters into this one in place and returns this, so totals
        /// can be chained.
        /// </summary>
        public PerfStat Update(PerfStat perfStat)
        {
            this.Scans += perfStat.Scans;
            this.Pages += perfStat.Pages;
            this.BarcodeTimeMs += perfStat.BarcodeTimeMs;
            this.TotalTimeMs += perfStat.TotalTimeMs;
            return this;
        }

        public static PerfStat Clone(PerfStat from)
        {
            // Gives a separate instance, so a later Update or Clear on the copy leaves the source
            // unchanged.
            return new PerfStat() { Scans = from.Scans, Pages = from.Pages, BarcodeTimeMs = from.BarcodeTimeMs, TotalTimeMs = from.TotalTimeMs };
        }
        public void Clear()
        {
            this.Scans = 0;
            this.Pages = 0;
            this.BarcodeTimeMs = 0;
            this.TotalTimeMs = 0;
        }
    }
}
