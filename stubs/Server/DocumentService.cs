// Stand-in for the document server (runs on this machine only): the SOAP web methods.
using System;
using System.Collections.Generic;
using System.IO;
using System.ServiceModel;
using System.Xml.Linq;
using Microsoft.AspNetCore.Http;

namespace DocumentServerStandIn
{
    [ServiceContract(Namespace = Ns)]
    public partial interface IDornenoDirect
    {
        public const string Ns = "http://tempuri.org/";

        [OperationContract(Action = Ns + "TestConnection")]
        [return: MessageParameter(Name = "TestConnectionResult")]
        bool TestConnection();

        [OperationContract(Action = Ns + "GetServerVersion")]
        [return: MessageParameter(Name = "GetServerVersionResult")]
        string GetServerVersion();

        [OperationContract(Action = Ns + "Login")]
        [return: MessageParameter(Name = "LoginResult")]
        int Login(string user, string password);

        [OperationContract(Action = Ns + "GetUser")]
        [return: MessageParameter(Name = "GetUserResult")]
        string GetUser(string user);

        [OperationContract(Action = Ns + "StoreClientVersion")]
        void StoreClientVersion(string clientVersion);

        [OperationContract(Action = Ns + "GetOption")]
        [return: MessageParameter(Name = "GetOptionResult")]
        bool GetOption(string optionName);

        [OperationContract(Action = Ns + "UseSingleLogon")]
        [return: MessageParameter(Name = "UseSingleLogonResult")]
        bool UseSingleLogon(string domain);

        [OperationContract(Action = Ns + "InsertItem")]
        void InsertItem(string xml, string extension);

        [OperationContract(Action = Ns + "GetExtension")]
        [return: MessageParameter(Name = "GetExtensionResult")]
        string GetExtension(string itemKey);

        [OperationContract(Action = Ns + "SetExtension")]
        [return: MessageParameter(Name = "SetExtensionResult")]
        bool SetExtension(string itemKey, string newExtension);

        [OperationContract(Action = Ns + "UploadExceedsLimit")]
        [return: MessageParameter(Name = "UploadExceedsLimitResult")]
        bool UploadExceedsLimit(long fileSize);

        [OperationContract(Action = Ns + "GetFileSize")]
        [return: MessageParameter(Name = "GetFileSizeResult")]
        long GetFileSize(string blobKey);

        [OperationContract(Action = Ns + "IsReadOnly")]
        [return: MessageParameter(Name = "IsReadOnlyResult")]
        bool IsReadOnly(string itemKey);

        [OperationContract(Action = Ns + "HasAccess")]
        [return: MessageParameter(Name = "HasAccessResult")]
        bool HasAccess(string itemKey);

        [OperationContract(Action = Ns + "GetFileProperties")]
        [return: MessageParameter(Name = "GetFilePropertiesResult")]
        string GetFileProperties(string itemKey);

        [OperationContract(Action = Ns + "GetDocumentTitle")]
        [return: MessageParameter(Name = "GetDocumentTitleResult")]
        string GetDocumentTitle(string itemKey);

        [OperationContract(Action = Ns + "StartUpload")]
        [return: MessageParameter(Name = "StartUploadResult")]
        string StartUpload(string itemKey);

        [OperationContract(Action = Ns + "UploadFilePart")]
        [return: MessageParameter(Name = "UploadFilePartResult")]
        bool UploadFilePart(string itemKey, string file, byte[] filePart, long offset);

        [OperationContract(Action = Ns + "EndUpload")]
        [return: MessageParameter(Name = "EndUploadResult")]
        bool EndUpload(string itemKey, string tempFile, bool createFileVersion);

        [OperationContract(Action = Ns + "DownloadBlob")]
        [return: MessageParameter(Name = "DownloadBlobResult")]
        string DownloadBlob(string itemKey, ref long fileSize);

        [OperationContract(Action = Ns + "EndDownload")]
        void EndDownload(string itemKey, string file);

        [OperationContract(Action = Ns + "OpenDoc")]
        [return: MessageParameter(Name = "OpenDocResult")]
        bool OpenDoc(string blobKey);

        [OperationContract(Action = Ns + "CloseDoc")]
        [return: MessageParameter(Name = "CloseDocResult")]
        bool CloseDoc(string blobKey);

        [OperationContract(Action = Ns + "FileLockedBy")]
        [return: MessageParameter(Name = "FileLockedByResult")]
        string FileLockedBy(string blobKey);
    }

    /// <summary>The web methods, one instance per request; the session comes from the request.</summary>
    public sealed partial class DornenoDirect : IDornenoDirect
    {
        readonly Store store;
        readonly Session session;

        public DornenoDirect(Store store, IHttpContextAccessor http)
        {
            this.store = store;
            session = Sessions.Current(http.HttpContext) ?? new Session();
        }

        string User => session.User ?? "";

        static FaultException Fault(string message) => new FaultException(new FaultReason(message), new FaultCode("Client"), null);

        ItemMeta Item(string key) => store.Find(key) ?? throw Fault("unknown item '" + key + "'");

        /// <summary>The token of an upload/download info string "item=..|path=TOKEN|username=..", or the string itself.</summary>
        static string TokenOf(string info)
        {
            if (string.IsNullOrEmpty(info)) return info;
            foreach (string pair in info.Split('|'))
            {
                string[] kv = pair.Split('=', 2);
                if (kv.Length == 2 && kv[0] == "path") return kv[1];
            }
            return info;
        }

        string Info(string key, string token) => "item=" + key + "|path=" + token + "|username=" + User;

        public bool TestConnection() => true;

        public string GetServerVersion() => "6.1.0";

        public int Login(string user, string password)
        {
            if (string.IsNullOrEmpty(user)) return 0;
            int known = CheckLogin(user, password);
            if (known != 1) return known;
            if (string.IsNullOrEmpty(session.User)) store.SetUser(session, user);
            return 1;
        }

        public string GetUser(string user) => string.IsNullOrEmpty(user) ? User : user;

        public void StoreClientVersion(string clientVersion)
        {
            lock (store)
                File.AppendAllText(Path.Combine(store.Root, "clientversions.txt"),
                    DateTime.Now.ToString("s") + " " + User + " " + clientVersion + Environment.NewLine);
        }

        public bool GetOption(string optionName) => store.Option(optionName);

        public bool UseSingleLogon(string domain) => store.Option("UseSingleLogon");

        public void InsertItem(string xml, string extension)
        {
            XElement e;
            try { e = XElement.Parse(xml ?? ""); }
            catch (Exception ex) { throw Fault("item xml cannot be read: " + ex.Message); }
            if (e.Name == "ITEMS") { InsertItems(e, extension); return; }
            string V(string name) => ((string)e.Element(name) ?? "").Trim();
            var m = new ItemMeta
            {
                Key = V("ITEMKEY"), ParentKey = V("PARENTKEY"), FileName = V("FILENAME"), Subject = V("SUBJECT"),
                Template = V("TEMPLATE"), Extension = extension ?? "", Author = User, Date = DateTime.Now.ToString("yyyy-MM-dd"),
            };
            try { store.Insert(m); }
            catch (InvalidOperationException ex) { throw Fault(ex.Message); }
        }

        public string GetExtension(string itemKey) => TemplateFile(itemKey) != null ? ".dorneno" : Item(itemKey).Extension;

        public bool SetExtension(string itemKey, string newExtension) =>
            store.Update(itemKey, m => { m.Extension = newExtension ?? ""; return true; });

        public bool UploadExceedsLimit(long fileSize)
        {
            long limit = store.UploadLimit();
            return limit > 0 && fileSize > limit;
        }

        public long GetFileSize(string blobKey) => store.Size(blobKey);

        public bool IsReadOnly(string itemKey) => Item(itemKey).ReadOnly;

        public bool HasAccess(string itemKey) => store.Find(itemKey) != null;

        public string GetFileProperties(string itemKey)
        {
            var m = Item(itemKey);
            return new XElement("FILE",
                new XElement("SERVERPATH", m.ParentKey + "/" + m.FileName),
                new XElement("AUTHOR", m.Author), new XElement("SUBJECT", m.Subject),
                new XElement("DATE", m.Date), new XElement("ITEMLOCATION", m.ParentKey), new XElement("URL", m.Key)).ToString(SaveOptions.DisableFormatting);
        }

        public string GetDocumentTitle(string itemKey)
        {
            var m = Item(itemKey);
            return m.Subject.Length > 0 ? m.Subject : m.FileName;
        }

        public string StartUpload(string itemKey)
        {
            try { return Info(itemKey, store.StartUpload(itemKey)); }
            catch (InvalidOperationException ex) { throw Fault(ex.Message); }
        }

        public bool UploadFilePart(string itemKey, string file, byte[] filePart, long offset) =>
            store.WritePart(itemKey, TokenOf(file), filePart, offset);

        public bool EndUpload(string itemKey, string tempFile, bool createFileVersion)
        {
            try
            {
                if (createFileVersion) store.KeepVersion(itemKey);
                store.FinishUpload(itemKey, TokenOf(tempFile), true);
                return false; // finished
            }
            catch (Exception ex) when (ex is InvalidOperationException || ex is InvalidDataException || ex is IOException)
            {
                Console.Error.WriteLine("EndUpload " + itemKey + ": " + ex.Message);
                return true; // could not be finished
            }
        }

        public string DownloadBlob(string itemKey, ref long fileSize)
        {
            if (TemplateFile(itemKey) is string template) return Download(template, ref fileSize);
            if (!store.IsStored(itemKey) || !File.Exists(store.BinPath(itemKey))) throw Fault("no stored document '" + itemKey + "'");
            fileSize = store.Size(itemKey);
            string token = Store.NewToken();
            if (store.Option("StreamFilesFromSource")) return Info(itemKey, token);
            Store.Pack(store.BinPath(itemKey), Path.Combine(store.DownloadDir, token + ".ddz"));
            fileSize = new FileInfo(Path.Combine(store.DownloadDir, token + ".ddz")).Length; // the client reads this many bytes of the packed file
            return token + ".ddz";
        }

        public void EndDownload(string itemKey, string file)
        {
            string name = Path.GetFileName(file ?? "");
            if (name.EndsWith(".ddz", StringComparison.OrdinalIgnoreCase)) File.Delete(Path.Combine(store.DownloadDir, name));
        }

        public bool OpenDoc(string blobKey)
        {
            string user = User;
            if (user.Length == 0) return false;
            return store.Update(blobKey, m =>
            {
                if (m.LockedBy.Length > 0 && !string.Equals(m.LockedBy, user, StringComparison.OrdinalIgnoreCase)) return false;
                m.LockedBy = user;
                return true;
            });
        }

        public bool CloseDoc(string blobKey)
        {
            string user = User;
            return store.Update(blobKey, m =>
            {
                if (m.LockedBy.Length > 0 && !string.Equals(m.LockedBy, user, StringComparison.OrdinalIgnoreCase)) return false;
                m.LockedBy = "";
                return true;
            });
        }

        /// <summary>"USER|COMPUTER" of the lock, empty when there is none; every client of the stand-in runs on this machine.</summary>
        public string FileLockedBy(string blobKey) => store.Find(blobKey) is ItemMeta m && m.LockedBy.Length > 0 ? m.LockedBy + "|" + Environment.MachineName : "";
    }
}
