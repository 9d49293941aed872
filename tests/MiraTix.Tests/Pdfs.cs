/*
 * Creates throwaway PDF and text files in a temporary folder unique to each instance, and reads
 * page counts, page texts, rotations and top-level bookmarks back out of PDFs with iTextSharp. A
 * test builds its inputs with Make or MakeText, passes the returned paths on, then checks the
 * results with the static readers, which take either a path or the PDF bytes. Each reader opens a
 * PdfReader and closes it in a finally block, so the file is released even when the read throws.
 * Dispose deletes the folder with everything in it.
 */
using System;
using System.IO;
using System.Text;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace MiraTix.Tests
{
    /// <summary>Makes the test PDFs with iTextSharp and reads back what the tests check.</summary>
    internal sealed class Pdfs : IDisposable
    {
        /// <summary>
        /// A new GUID per instance keeps tests that run at the same time out of each other's files;
        /// the "N" format gives 32 hex digits without hyphens.
        /// </summary>
        public string Folder { get; } = Path.Combine(Path.GetTempPath(), "MiraTix.Tests." + Guid.NewGuid().ToString("N"));

        public Pdfs()
        {
            // The folder must exist before Make or MakeText write into it.
            Directory.CreateDirectory(Folder);
        }

        public string PathOf(string name) => Path.Combine(Folder, name);

        /// <summary>One page per text, each page showing its text; optionally a bookmark per page
        /// (titled with the text) and an RGB image of 40 x 30 pixels on the first page.</summary>
        public string Make(string name, string[] texts, bool bookmarks = false, bool image = false)
        {
            string path = PathOf(name);
            using (FileStream stream = new FileStream(path, FileMode.Create))
            {
                Document document = new Document(PageSize.A4);
                // The writer has to be bound to the document and stream before Open, or nothing is
                // written to the file.
                PdfWriter writer = PdfWriter.GetInstance(document, stream);
                document.Open();
                for (int i = 0; i < texts.Length; i++)
                {
                    // Open already starts the first page, so a new page is only needed from the
                    // second text on; text i ends up on page i + 1.
                    if (i > 0)
                        document.NewPage();
                    document.Add(new Paragraph(texts[i]));
                    if (image && i == 0)
                        document.Add(Image.GetInstance(40, 30, 3, 8, new byte[40 * 30 * 3]));
                    // Each bookmark goes straight under the root outline and fits page i + 1 in
                    // the window, so three texts give three top-level entries in page order.
                    if (bookmarks)
                        new PdfOutline(writer.DirectContent.RootOutline,
                            PdfAction.GotoLocalPage(i + 1, new PdfDestination(PdfDestination.FIT), writer), texts[i]);
                }
                // Close writes out the finished PDF, and it has to happen while the stream is
                // still open.
                document.Close();
            }
            return path;
        }

        public string MakeText(string name, string text)
        {
            string path = PathOf(name);
            File.WriteAllText(path, text);
            return path;
        }

        public static int PageCount(string path)
        {
            PdfReader reader = new PdfReader(path);
            try { return reader.NumberOfPages; } finally { reader.Close(); }
        }

        /// <summary>The text shown on each page (the strings of its content stream).</summary>
        public static string[] Texts(string path) => Texts(File.ReadAllBytes(path));

        public static string[] Texts(byte[] pdf)
        {
            PdfReader reader = new PdfReader(pdf);
            try
            {
                string[] texts = new string[reader.NumberOfPages];
                for (int i = 1; i <= texts.Length; i++)
                {
                    // Collects the characters between each '(' and the next ')' in the
                    // ASCII-decoded content stream; for example "BT (Ab) Tj (Cd) Tj ET" yields
                    // "AbCd".
                    string content = Encoding.ASCII.GetString(reader.GetPageContent(i));
                    StringBuilder text = new StringBuilder();
                    for (int open = content.IndexOf('('); open >= 0; open = content.IndexOf('(', open + 1))
                        text.Append(content, open + 1, content.IndexOf(')', open) - open - 1);
                    texts[i - 1] = text.ToString();
                }
                return texts;
            }
            finally { reader.Close(); }
        }

        public static int[] Rotations(byte[] pdf)
        {
            PdfReader reader = new PdfReader(pdf);
            try
            {
                int[] rotations = new int[reader.NumberOfPages];
                for (int i = 1; i <= rotations.Length; i++)
                    rotations[i - 1] = reader.GetPageRotation(i);
                return rotations;
            }
            finally { reader.Close(); }
        }

        /// <summary>Bookmark titles and the page each points to, as "title:page".</summary>
        public static string[] Bookmarks(string path)
        {
            PdfReader reader = new PdfReader(path);
            try
            {
                var list = SimpleBookmark.GetBookmark(reader);
                // GetBookmark gives null for a PDF without an outline, which becomes an empty
                // array. Only top-level entries are read.
                string[] marks = new string[list == null ? 0 : list.Count];
                for (int i = 0; i < marks.Length; i++)
                    marks[i] = list[i]["Title"] + ":" + list[i]["Page"].ToString().Split(' ')[0];
                return marks;
            }
            finally { reader.Close(); }
        }

        public void Dispose()
        {
            // An IOException, such as one caused by a file still held open, is swallowed so that
            // cleanup cannot fail a test.
            try { Directory.Delete(Folder, true); } catch (IOException) { }
        }
    }
}
