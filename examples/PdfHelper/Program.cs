// Example: a caller of the PDF helper library (Dorneno.MiraTix.DornenoPDFFile), one job a command.
using System;
using System.IO;
using System.Linq;
using Dorneno.MiraTix;

internal static class Program
{
    private const string Usage = @"PdfHelper info FILE.pdf                      pages, image facts, corrupt or not
PdfHelper extract FILE.pdf PAGE OUT.pdf         one page to a new file
PdfHelper append FILE.pdf PAGE TARGET.pdf       one page added to the end of another file
PdfHelper split FILE.pdf                        one file a page, beside FILE (FILE.000, FILE.001, ...)
PdfHelper merge OUT.pdf FILE.pdf FILE.pdf...    files one after another, bookmarks kept
PdfHelper rotate FILE.pdf PAGE DEGREES OUT.pdf  one page turned, the whole file written to OUT
PdfHelper render FILE.pdf OUT.tif               all pages to a (multi-page) image";

    private static int Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.Error.WriteLine(Usage);
            return 2;
        }
        string command = args[0], file = args[1];
        if (command == "merge")
        {
            bool merged = new DornenoPDFFile().MergePdfFiles(args.Skip(2).ToArray(), file);
            Console.WriteLine(merged ? "merged into " + file : "not merged");
            return merged ? 0 : 1;
        }

        using (DornenoPDFFile pdf = new DornenoPDFFile(file))
        {
            switch (command)
            {
                case "info":
                    Console.WriteLine("corrupt: " + DornenoPDFFile.IsCorruptPdf(file));
                    if (pdf.GetPdfImageData(out int pages, out int bitsPerPixel, out int maxWidth, out int maxHeight))
                        Console.WriteLine($"pages: {pages}, images: {bitsPerPixel} bits per pixel, at most {maxWidth} x {maxHeight} pixels, page 1 height: {pdf.PageHeight(1)} pt");
                    return 0;
                case "extract":
                    return Report(pdf.ExtractAndSavePdfPage(int.Parse(args[2]), args[3]), "page " + args[2] + " saved to " + args[3]);
                case "append":
                    return Report(pdf.ExtractAndAppendPdfPage(int.Parse(args[2]), args[3]), "page " + args[2] + " appended to " + args[3]);
                case "split":
                    string names = pdf.SplitAllPdfPages();
                    Console.WriteLine(names.Replace("|", Environment.NewLine));
                    return names.Length > 0 ? 0 : 1;
                case "rotate":
                    using (FileStream output = new FileStream(args[4], FileMode.Create))
                        pdf.RotatePage(int.Parse(args[2]), int.Parse(args[3]), output);
                    Console.WriteLine("written to " + args[4]);
                    return 0;
                case "render":
                    string image = pdf.PDFToImageConvertor(args[2]);
                    return Report(File.Exists(image), "rendered to " + image);
            }
        }
        Console.Error.WriteLine(Usage);
        return 2;
    }

    private static int Report(bool done, string what)
    {
        Console.WriteLine(done ? what : "failed: " + what);
        return done ? 0 : 1;
    }
}
