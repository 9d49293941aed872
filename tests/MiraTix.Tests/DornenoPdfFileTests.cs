/*
 * Exercises DornenoPDFFile on small PDFs that the Pdfs helper writes and releases in Dispose. It
 * covers opening and page counting, image statistics, corruption checks, extracting, appending,
 * splitting, merging with bookmarks, rotating and rendering pages to TIFF, JPEG and PNG. Each test
 * builds its own inputs from page texts, so expected results are the texts, bookmarks or rotations
 * that Pdfs reads back. xUnit creates a new instance for each test and disposes it afterwards, so
 * tests share no files through m_pdfs.
 */
using System;
using System.Drawing;
using System.IO;
using Dorneno.MiraTix;
using Xunit;

namespace MiraTix.Tests
{
    public class DornenoPdfFileTests : IDisposable
    {
        private readonly Pdfs m_pdfs = new Pdfs();
        /// <summary>
        /// Three one-line pages, used both as input and as the texts expected back.
        /// </summary>
        private static readonly string[] Three = { "Page one", "Page two", "Page three" };

        public void Dispose() => m_pdfs.Dispose();

        [Fact]
        public void OpensAPdfAndCountsItsPages()
        {
            string path = m_pdfs.Make("three.pdf", Three);
            using (DornenoPDFFile pdf = new DornenoPDFFile(path))
            {
                Assert.Equal(path, pdf.FileName);
                Assert.NotNull(pdf.PDFReader);
                Assert.Equal(3, pdf.Pages);
            }
        }

        [Fact]
        public void OpenPdfReturnsFalseForAMissingFileOrOneThatIsNotAPdf()
        {
            using (DornenoPDFFile pdf = new DornenoPDFFile())
            {
                // A missing file and a text file named .pdf both fail to open, and the reader
                // stays null after either.
                Assert.False(pdf.OpenPdf(m_pdfs.PathOf("missing.pdf")));
                Assert.False(pdf.OpenPdf(m_pdfs.MakeText("note.pdf", "just some text")));
                Assert.Null(pdf.PDFReader);
            }
        }

        [Fact]
        public void CountsPagesAndImages()
        {
            string path = m_pdfs.Make("image.pdf", new[] { "With an image", "Without" }, image: true);
            using (DornenoPDFFile pdf = new DornenoPDFFile(path))
            {
                Assert.True(pdf.GetPdfImageData(out int pages, out int bitsPerPixel, out int maxWidth, out int maxHeight));
                // The file built with image:true has two pages and one 24-bit image of 40 by 30
                // pixels on its first page.
                Assert.Equal(new[] { 2, 24, 40, 30 }, new[] { pages, bitsPerPixel, maxWidth, maxHeight });
            }
        }

        [Fact]
        public void ATextOnlyPdfAsksTheConverterWhetherItIsColour()
        {
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.Make("three.pdf", Three)))
            {
                Assert.True(pdf.GetPdfImageData(out int pages, out int bitsPerPixel, out int maxWidth, out int maxHeight));
                // With no images, bits per pixel comes back as 1 and the size as 0 by 0. 842
                // points is the height of an A4 page, so PageHeight is in points.
                Assert.Equal(new[] { 3, 1, 0, 0 }, new[] { pages, bitsPerPixel, maxWidth, maxHeight });
                Assert.Equal(842, pdf.PageHeight(1));
            }
        }

        [Fact]
        public void IsCorruptPdfTellsAPdfFromAFileThatIsNone()
        {
            Assert.False(DornenoPDFFile.IsCorruptPdf(m_pdfs.Make("three.pdf", Three)));
            Assert.True(DornenoPDFFile.IsCorruptPdf(m_pdfs.MakeText("note.pdf", "just some text")));
            // A missing file also counts as corrupt, not only a file that is not a PDF.
            Assert.True(DornenoPDFFile.IsCorruptPdf(m_pdfs.PathOf("missing.pdf")));
        }

        [Fact]
        public void ExtractsOnePageToANewFile()
        {
            string output = m_pdfs.PathOf("page2.pdf");
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.Make("three.pdf", Three)))
                Assert.True(pdf.ExtractAndSavePdfPage(2, output));
            Assert.Equal(new[] { "Page two" }, Pdfs.Texts(output));
        }

        [Fact]
        public void ExtractingAPagePastTheEndOrFromANonPdfReturnsFalse()
        {
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.Make("three.pdf", Three)))
                Assert.False(pdf.ExtractAndSavePdfPage(4, m_pdfs.PathOf("page4.pdf")));
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.MakeText("note.pdf", "just some text")))
                Assert.False(pdf.ExtractAndSavePdfPage(1, m_pdfs.PathOf("page1.pdf")));
            // The failed extraction from the text file leaves no output file behind.
            Assert.False(File.Exists(m_pdfs.PathOf("page1.pdf")));
        }

        [Fact]
        public void SplitsAFileIntoOneFileAPage()
        {
            string path = m_pdfs.Make("three.pdf", Three);
            string names;
            using (DornenoPDFFile pdf = new DornenoPDFFile(path))
                names = pdf.SplitAllPdfPages();
            string[] files = names.Split('|');
            // Each part is named from the base name with a three-digit, zero-based index in place
            // of the extension, and the paths are joined by '|'.
            Assert.Equal(new[] { "three.000", "three.001", "three.002" }, Array.ConvertAll(files, Path.GetFileName));
            for (int i = 0; i < 3; i++)
                Assert.Equal(new[] { Three[i] }, Pdfs.Texts(files[i]));
        }

        [Fact]
        public void AppendsAPageToAnotherFile()
        {
            string target = m_pdfs.Make("target.pdf", new[] { "Target one" });
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.Make("three.pdf", Three)))
            {
                Assert.True(pdf.ExtractAndAppendPdfPage(3, target));
                // Pages go to the end of the target in call order: page 3, then page 1.
                Assert.True(pdf.ExtractAndAppendPdfPage(1, target));
            }
            Assert.Equal(new[] { "Target one", "Page three", "Page one" }, Pdfs.Texts(target));
        }

        [Fact]
        public void AppendingToAMissingFileOrAPagePastTheEndReturnsFalse()
        {
            string target = m_pdfs.Make("target.pdf", new[] { "Target one" });
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.Make("three.pdf", Three)))
            {
                Assert.False(pdf.ExtractAndAppendPdfPage(1, m_pdfs.PathOf("missing.pdf")));
                Assert.False(pdf.ExtractAndAppendPdfPage(4, target));
            }
            // Neither failed append changed the target.
            Assert.Equal(new[] { "Target one" }, Pdfs.Texts(target));
        }

        [Fact]
        public void MergesFilesKeepingTheirBookmarks()
        {
            string first = m_pdfs.Make("first.pdf", new[] { "First A", "First B" }, bookmarks: true);
            string second = m_pdfs.Make("second.pdf", new[] { "Second A", "Second B", "Second C" }, bookmarks: true);
            string output = m_pdfs.PathOf("merged.pdf");
            Assert.True(new DornenoPDFFile().MergePdfFiles(new[] { first, second }, output));
            Assert.Equal(new[] { "First A", "First B", "Second A", "Second B", "Second C" }, Pdfs.Texts(output));
            // Bookmarks read back as "title:page". The second file's pages are shifted by the
            // first file's two pages, so its pages 1 to 3 become 3 to 5.
            Assert.Equal(new[] { "First A:1", "First B:2", "Second A:3", "Second B:4", "Second C:5" }, Pdfs.Bookmarks(output));
        }

        [Fact]
        public void MergingFewerThanTwoFilesOrANonPdfReturnsFalse()
        {
            string first = m_pdfs.Make("first.pdf", new[] { "First A" });
            DornenoPDFFile pdf = new DornenoPDFFile();
            // A single input is refused, and no output file is created.
            Assert.False(pdf.MergePdfFiles(new[] { first }, m_pdfs.PathOf("one.pdf")));
            Assert.False(File.Exists(m_pdfs.PathOf("one.pdf")));
            Assert.False(pdf.MergePdfFiles(new[] { first, m_pdfs.MakeText("note.pdf", "just some text") }, m_pdfs.PathOf("two.pdf")));
        }

        [Fact]
        public void RotatesOnePage()
        {
            MemoryStream once = new MemoryStream(), twice = new MemoryStream();
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.Make("three.pdf", Three)))
                pdf.RotatePage(2, 90, once);
            // Only page 2 is turned, and the page texts are unchanged.
            Assert.Equal(new[] { 0, 90, 0 }, Pdfs.Rotations(once.ToArray()));
            Assert.Equal(Three, Pdfs.Texts(once.ToArray()));

            string rotated = m_pdfs.PathOf("rotated.pdf");
            File.WriteAllBytes(rotated, once.ToArray());
            using (DornenoPDFFile pdf = new DornenoPDFFile(rotated))
                pdf.RotatePage(2, 180, twice);
            // Rotation adds to the page's existing angle: 90 plus 180 gives 270.
            Assert.Equal(new[] { 0, 270, 0 }, Pdfs.Rotations(twice.ToArray()));
        }

        [Fact]
        public void RotatingAPagePastTheEndWritesNoDocument()
        {
            MemoryStream output = new MemoryStream();
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.Make("three.pdf", Three)))
                pdf.RotatePage(4, 90, output);
            // The stamper has written the PDF header when the missing page throws; nothing more.
            Assert.True(DornenoPDFFile.IsCorruptPdf(new MemoryStream(output.ToArray())));
        }

        [Fact]
        public void RendersAllPagesToAMultipageTiffThroughTheConverter()
        {
            string output = m_pdfs.PathOf("scan.tif");
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.Make("three.pdf", Three)))
                Assert.Equal(output, pdf.PDFToImageConvertor(output));
            using (Image image = Image.FromFile(output))
            {
                Assert.Equal(3, image.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page));
                // 595 by 842 points scaled by 300/72 gives 2479.2 by 3508.3, kept as 2479 by 3508.
                Assert.Equal(new Size(2479, 3508), image.Size); // A4 at 300 dpi
            }
        }

        [Fact]
        public void RendersOnePageToAPageNumberedFile()
        {
            using (DornenoPDFFile pdf = new DornenoPDFFile(m_pdfs.Make("three.pdf", Three)))
            {
                // Renders page 2 at 24 bits per pixel, fitted into a 1240 by 1754 box.
                string written = pdf.PDFPageToImageConvertor(m_pdfs.PathOf("scan.tif"), 2, 24, 1240, 1754);
                // The page number is added before the extension as four digits: scan.tif becomes
                // scan0002.tif.
                Assert.Equal(m_pdfs.PathOf("scan0002.tif"), written);
                using (Image image = Image.FromFile(written))
                    Assert.Equal(new Size(1239, 1754), image.Size); // fitted to 1240 x 1754: 150 dpi
            }
        }

        [Fact]
        public void RendersPageOneToAnImageStream()
        {
            string path = m_pdfs.Make("three.pdf", Three);
            using (MemoryStream jpeg = DornenoPDFFile.ConvertUnsupportedPageImage(path, true))
            using (Image image = Image.FromStream(jpeg))
            {
                Assert.Equal(System.Drawing.Imaging.ImageFormat.Jpeg, image.RawFormat);
                // 288/72 is a factor of 4, so 595 by 842 points give 2380 by 3368 pixels.
                Assert.Equal(new Size(2380, 3368), image.Size); // A4 at 288 dpi
            }
            using (MemoryStream png = DornenoPDFFile.ConvertUnsupportedPageImage(path, false))
            using (Image image = Image.FromStream(png))
                Assert.Equal(System.Drawing.Imaging.ImageFormat.Png, image.RawFormat);
            // A file that is not a PDF gives null instead of a stream.
            Assert.Null(DornenoPDFFile.ConvertUnsupportedPageImage(m_pdfs.MakeText("note.pdf", "just some text"), true));
        }
    }
}
