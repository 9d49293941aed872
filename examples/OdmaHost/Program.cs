// An ODMA-aware program in miniature: it calls the ODMA dialogs in the order a word processor
// does, with a window of its own as the dialogs' owner.
// Usage: OdmaHost.exe FILE   (FILE becomes a new document; the document picked in the open wizard
// is opened, changed and saved again)
using System;
using System.IO;
using System.Windows.Forms;
using FenbeTra.DornenoOdmaNamespace;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length != 1 || !File.Exists(args[0]))
        {
            Console.Error.WriteLine("usage: OdmaHost.exe FILE");
            return 2;
        }
        var window = new Form { Text = "ODMA host" };
        window.Show();
        int hwnd = window.Handle.ToInt32();
        var odma = new DornenoOdmaClass();
        int r = 0;

        odma.DoLogin(hwnd);
        Console.WriteLine("logged in: " + (DornenoOdmaClass.User == null ? "(nobody)" : DornenoOdmaClass.User.UserName));

        // File > Save As: the wizard registers the document, then the program writes it and saves.
        // A document that the wizard made (merged with a template) is kept, as Word opens it.
        string id = odma.SaveAs(ref r, "", Path.GetExtension(args[0]), hwnd);
        Console.WriteLine("save as: " + r + " " + id);
        if (r != 0) return 1;
        string path = odma.OpenDoc(ref r, 0, id, hwnd);
        if (!File.Exists(path)) File.Copy(args[0], path);
        odma.SaveDoc(ref r, id);
        Console.WriteLine("close: " + odma.CloseDoc(id, 0, 0, "", 0));

        // File > Open: the open wizard picks the document, then a local copy is changed and saved
        // as a new version.
        id = odma.SelectDoc(ref r, 0, hwnd);
        Console.WriteLine("select: " + r + " " + id);
        if (r != 0) return 1;
        path = odma.OpenDoc(ref r, 0, id, hwnd);
        Console.WriteLine("open: " + r + " " + path + " same bytes: " + (r == 0 && Same(args[0], path)));
        if (r != 0) return 1;
        File.AppendAllText(path, Environment.NewLine + "changed " + DateTime.Now.ToString("s"));
        odma.SaveDoc(ref r, id);
        Console.WriteLine("close: " + odma.CloseDoc(id, 0, 0, "", 0));

        Console.WriteLine("new document id: " + odma.NewDoc(ref r, 0, ".txt", ""));
        Console.WriteLine("author: " + odma.GetDocInfo(ref r, id, 1) + " (" + r + ")");
        Console.WriteLine("name: " + odma.GetDocInfo(ref r, id, (int)FenbeTra.OdmaProperties.DocumentName) + " (" + r + ")");
        window.Close();
        return 0;
    }

    static bool Same(string a, string b)
    {
        byte[] x = File.ReadAllBytes(a), y = File.ReadAllBytes(b);
        return x.Length == y.Length && System.Linq.Enumerable.SequenceEqual(x, y);
    }
}
