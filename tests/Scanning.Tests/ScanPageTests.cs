/*
 * Unit tests of the steps applied to one scanned page: Imaging's blank-page test with separate
 * grey and colour thresholds, barcode recognition in ScanPage.ProcessPage with and without a
 * BarcodeConfig, and FaxConfig defaults. Processed ties a ScanPage to a fresh ScanJob with the
 * given config and monitor, runs ProcessPage, asserts that it succeeded, and returns the page so
 * its barcode properties can be checked.
 */
using System.Drawing;
using Dorneno.Scanning;
using Xunit;

namespace Scanning.Tests
{
    public class ScanPageTests
    {
        /// <summary>
        /// Without a monitor argument a new one is made, so a page only shares a monitor when the
        /// test passes one in.
        /// </summary>
        static ScanPage Processed(Bitmap bmp, BarcodeConfig oConfig, ScanJobMonitor sjm = null)
        {
            ScanPage page = new ScanPage();
            page.ScanJob = new ScanJob(sjm ?? new ScanJobMonitor(), "t", TestPages.NewFolder(), oConfig);
            page.SourcePageNumber = 1;
            page.Image = bmp;
            Assert.True(page.ProcessPage(0));
            return page;
        }

        [Fact]
        public void APageIsEmptyUpToTheThresholdOfItsColourKind()
        {
            using (Bitmap bmp = TestPages.Page(null))
            {
                Imaging img = new Imaging();
                Assert.True(img.BitmapOpen(bmp));
                int iComplexity = img.BitmapComplexity;
                // A blank page still has some complexity, and it must stay below 100 for the
                // threshold steps below to mean anything.
                Assert.InRange(iComplexity, 1, 99);
                Assert.False(img.BitmapIsEmptyPage); // no threshold, no test
                // The threshold is inclusive: with a complexity of 12, a threshold of 12 makes the
                // page empty and a threshold of 11 does not.
                img.MaxEmptyPageComplexity = iComplexity;
                Assert.True(img.BitmapIsEmptyPage);
                img.MaxEmptyPageComplexity = iComplexity - 1;
                Assert.False(img.BitmapIsEmptyPage);

                // A 3 x 3 red square turns the page into a colour page; BitmapOpen has to run
                // again so the changed bitmap is measured.
                using (Graphics g = Graphics.FromImage(bmp)) g.FillRectangle(Brushes.Red, 10, 10, 3, 3);
                Assert.True(img.BitmapOpen(bmp));
                img.MaxEmptyPageComplexity = 100;
                Assert.False(img.BitmapIsEmptyPage); // a colour page goes by the colour threshold
                img.MaxEmptyPageComplexityColor = 100;
                Assert.True(img.BitmapIsEmptyPage);
            }
            using (Bitmap bmp = TestPages.Page("Text"))
            {
                // A page with text is not empty, even at a threshold of 100.
                Imaging img = new Imaging { MaxEmptyPageComplexity = 100 };
                img.BitmapOpen(bmp);
                Assert.False(img.BitmapIsEmptyPage);
            }
        }

        [Fact]
        public void OnlySplitterCodesCountWithoutAConfigAndAConfigsMaskDecidesTheOthers()
        {
            // Without a config only the splitter and sub-splitter codes are recognised, and any
            // other code leaves Barcodes null.
            Assert.True(Processed(TestPages.BarcodePage("DORNENO"), null).IsSplitterBarcode);
            Assert.True(Processed(TestPages.BarcodePage("DDIS2"), null).IsSubSplitterBarcode);
            ScanPage other = Processed(TestPages.BarcodePage("INV123"), null);
            Assert.False(other.IsSplitterBarcode);
            Assert.Null(other.Barcodes);

            BarcodeConfig oConfig = new BarcodeConfig { BarcodeMask = @"INV\d+" };
            Assert.Equal(new[] { "INV123" }, Processed(TestPages.BarcodePage("INV123"), oConfig).Barcodes);
            // "INV12X" gives null even though its start matches, so the mask has to cover the
            // whole code.
            Assert.Null(Processed(TestPages.BarcodePage("INV12X"), oConfig).Barcodes);
            oConfig.ImageDespeckle = true;
            Assert.Equal(new[] { "INV123" }, Processed(TestPages.BarcodePage("INV123"), oConfig).Barcodes);

            // Non-item barcodes ignored: the monitor must know the code too.
            oConfig.IgnoreNonItemBarcodes = true;
            ScanJobMonitor sjm = new ScanJobMonitor();
            Assert.Equal(new[] { "INV123" }, Processed(TestPages.BarcodePage("INV123"), oConfig, sjm).Barcodes);
            Assert.False(new BarcodeConfig { BarcodeMask = "X" }.IsValidBarcode(""));
            Assert.False(sjm.IsValidBarcode("INV123", null));
            sjm.ScanProfiles.Add(oConfig);
            Assert.True(sjm.IsValidBarcode("INV123", null));
        }

        [Fact]
        public void FaxConfigKeepsEachSettingApartAndDefaultsToEmpty()
        {
            // Each property starts as an empty string and keeps its own value once set.
            FaxConfig fc = new FaxConfig();
            Assert.Equal("", fc.InputPath);
            fc.InputPath = "in";
            fc.FaxName = "fax";
            fc.UserName = "user";
            Assert.Equal(new[] { "in", "fax", "user" }, new[] { fc.InputPath, fc.FaxName, fc.UserName });
        }
    }
}
