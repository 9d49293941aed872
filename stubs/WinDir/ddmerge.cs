// Plain stand-in for ddmerge.exe, the merge program of the Windows folder that the ODMA save
// wizard runs on a template: ddmerge "TEMPLATE" "DATAFILE" "LANGUAGE" "" "" "1" "1".
// The wizard moves TEMPLATE to the document afterwards, so the merge is written into TEMPLATE:
// each merge field «NAME» of its text takes the value of the field NAME of the data file (the
// item's fields as the server's merge file gives them, <ITEM><NAME>value</NAME>...</ITEM>).
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;

static class DdMerge
{
    static int Main(string[] args)
    {
        if (args.Length < 2) { Console.Error.WriteLine("usage: ddmerge TEMPLATE DATAFILE [LANGUAGE ...]"); return 2; }
        string text = File.ReadAllText(args[0], Encoding.UTF8);
        foreach (XElement field in XElement.Load(args[1]).DescendantsAndSelf().Where(e => !e.HasElements))
            text = text.Replace("\u00AB" + field.Name.LocalName + "\u00BB", field.Value);
        File.WriteAllText(args[0], text, new UTF8Encoding(false));
        return 0;
    }
}
