// Plain stand-in for the Aspose.Pdf library (paid, not to be had here): the licence and the
// document members that the callers use. A document is read and written with iTextSharp.
// The licence is not checked: SetLicense only needs a stream to read, and no licence file exists.
using System;
using System.Collections.Generic;
using System.IO;
using iTextSharp.text.pdf;

namespace Aspose.Pdf
{
    public class License
    {
        /// <summary>Reads the licence stream; a missing stream (null) throws, as no licence is there.</summary>
        public void SetLicense(Stream licenseStream)
        {
            if (licenseStream == null)
                throw new ArgumentNullException(nameof(licenseStream));
            licenseStream.CopyTo(Stream.Null);
        }
    }

    /// <summary>A PDF document: the pages of a file, or an empty document that pages are added to.</summary>
    public class Document : IDisposable
    {
        private readonly PdfReader m_reader;

        public Document()
        {
            Pages = new PageCollection();
        }

        /// <summary>Opens a PDF file; a file that is missing or not a PDF throws.</summary>
        public Document(string fileName) : this()
        {
            m_reader = new PdfReader(fileName);
            for (int i = 1; i <= m_reader.NumberOfPages; i++)
                Pages.Add(new Page(m_reader, i));
        }

        public PageCollection Pages { get; }

        /// <summary>Writes the pages, in order, to a new PDF file.</summary>
        public void Save(string outputFileName)
        {
            using (FileStream stream = new FileStream(outputFileName, FileMode.Create))
            {
                iTextSharp.text.Document document = new iTextSharp.text.Document(Pages.Count > 0 ? Pages[1].Size : iTextSharp.text.PageSize.A4);
                PdfCopy copy = new PdfCopy(document, stream);
                document.Open();
                for (int i = 1; i <= Pages.Count; i++)
                    copy.AddPage(copy.GetImportedPage(Pages[i].Reader, Pages[i].Number));
                document.Close();
            }
        }

        public void Dispose()
        {
            m_reader?.Close();
        }
    }

    /// <summary>The pages of a document, numbered from 1.</summary>
    public class PageCollection
    {
        private readonly List<Page> m_pages = new List<Page>();

        public int Count => m_pages.Count;

        public Page this[int index]
        {
            get
            {
                if (index < 1 || index > m_pages.Count)
                    throw new IndexOutOfRangeException("Page " + index + " is not in 1.." + m_pages.Count);
                return m_pages[index - 1];
            }
        }

        public void Add(Page page)
        {
            m_pages.Add(page);
        }
    }

    /// <summary>One page of a PDF file: its reader and 1-based number.</summary>
    public class Page
    {
        internal Page(PdfReader reader, int number)
        {
            Reader = reader;
            Number = number;
        }

        internal PdfReader Reader { get; }
        internal int Number { get; }

        /// <summary>The page size in points, rotation applied.</summary>
        internal iTextSharp.text.Rectangle Size => Reader.GetPageSizeWithRotation(Number);
    }
}
