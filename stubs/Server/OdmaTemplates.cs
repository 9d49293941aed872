// Stand-in for the document server (runs on this machine only): the Word templates that the ODMA
// save wizard (FenbeTra) merges a new document with. The templates are the files of
// STORE/templates (NAME.DOT); the merge file of a document's file holds its document's fields.
using System;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Xml.Linq;

namespace DocumentServerStandIn
{
    public partial interface IDornenoDirect
    {
        [OperationContract(Action = Ns + "GetTemplatesForProcess")]
        [return: MessageParameter(Name = "GetTemplatesForProcessResult")]
        string GetTemplatesForProcess(string bookKey, string processName);

        [OperationContract(Action = Ns + "GetDotMergeFile")]
        [return: MessageParameter(Name = "GetDotMergeFileResult")]
        string GetDotMergeFile(string blobItemKey, string template, ref long fileSize);
    }

    public sealed partial class DornenoDirect
    {
        string TemplatesDir => Path.Combine(store.Root, "templates");

        /// <summary>The templates, as &lt;ITEMS&gt;&lt;ITEM&gt; with the name (TEXT1) and the file (TEMPLATELOCATION).</summary>
        public string GetTemplatesForProcess(string bookKey, string processName) =>
            new XElement("ITEMS", (Directory.Exists(TemplatesDir) ? Directory.GetFiles(TemplatesDir) : new string[0]).OrderBy(f => f)
                .Select(f => new XElement("ITEM", new XElement("TEXT1", Path.GetFileNameWithoutExtension(f)), new XElement("TEMPLATELOCATION", Path.GetFileName(f).ToUpperInvariant()))))
                .ToString(SaveOptions.DisableFormatting);

        /// <summary>The merge file of the file "MERGEFILE_KEY": the fields of its document, packed for the download.</summary>
        public string GetDotMergeFile(string blobItemKey, string template, ref long fileSize)
        {
            string key = (blobItemKey ?? "").StartsWith("MERGEFILE_") ? blobItemKey.Substring(10) : blobItemKey;
            var document = Record(F(Record(key), "IT_PARENT_KEY")) ?? throw Fault("no document of '" + key + "'");
            string file = Path.Combine(store.UploadsDir, Store.NewToken() + ".xml");
            document.Save(file);
            try { return Download(file, ref fileSize); }
            finally { File.Delete(file); }
        }

        /// <summary>
        /// The template file of the key "TEMPLATE_NAME.DOT", null for any other key. Its download
        /// has the extension ".dorneno", which the wizard takes off before the merge.
        /// </summary>
        string TemplateFile(string key)
        {
            string name = (key ?? "").StartsWith("TEMPLATE_") ? Path.GetFileName(key.Substring(9)) : "";
            return name.Length > 0 ? Directory.GetFiles(TemplatesDir).FirstOrDefault(f => Same(Path.GetFileName(f), name)) ?? throw Fault("no template '" + name + "'") : null;
        }

        /// <summary>Packs the file into the download folder; gives its name there and its packed size.</summary>
        string Download(string file, ref long fileSize)
        {
            string name = Store.NewToken() + ".ddz";
            Store.Pack(file, Path.Combine(store.DownloadDir, name));
            fileSize = new FileInfo(Path.Combine(store.DownloadDir, name)).Length;
            return name;
        }
    }
}
