// Stand-in for the document server (runs on this machine only): the store of plain files behind it.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using System.Xml.Linq;

namespace DocumentServerStandIn
{
    /// <summary>Metadata of one document, kept as items/KEY.xml.</summary>
    public sealed class ItemMeta
    {
        public string Key = "", ParentKey = "", FileName = "", Extension = "", Subject = "", Template = "";
        public string Author = "", Date = "", LockedBy = "";
        public bool ReadOnly;

        public XElement ToXml()
        {
            return new XElement("ITEM",
                new XElement("ITEMKEY", Key), new XElement("PARENTKEY", ParentKey),
                new XElement("FILENAME", FileName), new XElement("EXTENSION", Extension),
                new XElement("SUBJECT", Subject), new XElement("TEMPLATE", Template),
                new XElement("AUTHOR", Author), new XElement("DATE", Date),
                new XElement("READONLY", ReadOnly ? "1" : "0"), new XElement("LOCKEDBY", LockedBy));
        }

        public static ItemMeta FromXml(XElement e)
        {
            string V(string name) => ((string)e.Element(name) ?? "").Trim();
            string ro = V("READONLY").ToLowerInvariant();
            return new ItemMeta
            {
                Key = V("ITEMKEY"), ParentKey = V("PARENTKEY"), FileName = V("FILENAME"), Extension = V("EXTENSION"),
                Subject = V("SUBJECT"), Template = V("TEMPLATE"), Author = V("AUTHOR"), Date = V("DATE"),
                LockedBy = V("LOCKEDBY"), ReadOnly = ro == "1" || ro == "true",
            };
        }
    }

    /// <summary>One client, known by its DDCSession cookie.</summary>
    public sealed class Session
    {
        public string Id = "";
        public string User = "";
    }

    /// <summary>
    /// The store in STOREDIR: folders.txt, settings.txt, items/ (KEY.xml + KEY.bin), uploads/ (part
    /// files of running uploads) and download/ (packed files waiting to be fetched). Items given with
    /// InsertItem stay in memory until their bytes arrive. One lock guards everything.
    /// </summary>
    public sealed partial class Store
    {
        readonly object gate = new object();
        readonly Dictionary<string, ItemMeta> pending = new Dictionary<string, ItemMeta>(StringComparer.Ordinal);
        readonly Dictionary<string, string> uploads = new Dictionary<string, string>(StringComparer.Ordinal); // token -> item key
        readonly Dictionary<string, Session> sessions = new Dictionary<string, Session>(StringComparer.Ordinal);

        public readonly string Root, ItemsDir, UploadsDir, DownloadDir;

        public Store(string root)
        {
            Root = Path.GetFullPath(root);
            ItemsDir = Path.Combine(Root, "items");
            UploadsDir = Path.Combine(Root, "uploads");
            DownloadDir = Path.Combine(Root, "download");
            Directory.CreateDirectory(ItemsDir);
            Directory.CreateDirectory(UploadsDir);
            Directory.CreateDirectory(DownloadDir);
        }

        public static string NewToken()
        {
            return Convert.ToHexString(RandomNumberGenerator.GetBytes(16)).ToLowerInvariant();
        }

        // ---- sessions ----

        public Session NewSession()
        {
            lock (gate)
            {
                var s = new Session { Id = NewToken() };
                sessions[s.Id] = s;
                return s;
            }
        }

        public Session FindSession(string id)
        {
            lock (gate)
                return id != null && sessions.TryGetValue(id, out var s) ? s : null;
        }

        public void SetUser(Session s, string user)
        {
            lock (gate) s.User = user ?? "";
        }

        // ---- folders.txt and settings.txt, read each time they are needed ----

        public bool IsFolder(string key)
        {
            string file = Path.Combine(Root, "folders.txt");
            if (string.IsNullOrEmpty(key) || !File.Exists(file)) return false;
            foreach (string raw in File.ReadAllLines(file))
            {
                string line = raw.Trim();
                if (line.Length == 0) continue;
                int space = line.IndexOf(' ');
                if ((space < 0 ? line : line.Substring(0, space)) == key) return true;
            }
            return false;
        }

        /// <summary>The value of NAME in settings.txt ("Name=value" lines), null when missing.</summary>
        public string Setting(string name)
        {
            string file = Path.Combine(Root, "settings.txt");
            if (string.IsNullOrEmpty(name) || !File.Exists(file)) return null;
            string found = null;
            foreach (string raw in File.ReadAllLines(file))
            {
                int eq = raw.IndexOf('=');
                if (eq > 0 && string.Equals(raw.Substring(0, eq).Trim(), name.Trim(), StringComparison.OrdinalIgnoreCase))
                    found = raw.Substring(eq + 1).Trim();
            }
            return found;
        }

        public bool Option(string name)
        {
            string v = (Setting(name) ?? "").ToLowerInvariant();
            return v == "1" || v == "true" || v == "yes" || v == "on";
        }

        public long UploadLimit()
        {
            return long.TryParse(Setting("UploadLimit"), out long limit) && limit > 0 ? limit : 0;
        }

        // ---- items ----

        /// <summary>A key can name files in items/: no path separators, no leading dot, no control characters.</summary>
        public static bool IsUsableKey(string key)
        {
            if (string.IsNullOrEmpty(key) || key.Length > 200 || key.StartsWith(".")) return false;
            foreach (char c in key)
                if (c == '/' || c == '\\' || c == ':' || char.IsControl(c)) return false;
            return true;
        }

        string MetaPath(string key) => Path.Combine(ItemsDir, key + ".xml");
        public string BinPath(string key) => Path.Combine(ItemsDir, key + ".bin");

        public bool IsStored(string key)
        {
            return IsUsableKey(key) && File.Exists(MetaPath(key));
        }

        /// <summary>The metadata of a stored or pending item, null when there is none.</summary>
        public ItemMeta Find(string key)
        {
            lock (gate) return FindLocked(key);
        }

        ItemMeta FindLocked(string key)
        {
            if (!IsUsableKey(key)) return null;
            if (pending.TryGetValue(key, out var p)) return p;
            return File.Exists(MetaPath(key)) ? ItemMeta.FromXml(XElement.Load(MetaPath(key))) : null;
        }

        void SaveLocked(ItemMeta m)
        {
            if (pending.ContainsKey(m.Key)) { pending[m.Key] = m; return; }
            string tmp = MetaPath(m.Key) + ".tmp";
            m.ToXml().Save(tmp);
            File.Move(tmp, MetaPath(m.Key), true);
        }

        /// <summary>Applies CHANGE to the item's metadata and saves it; false when the item is unknown or CHANGE says no.</summary>
        public bool Update(string key, Func<ItemMeta, bool> change)
        {
            lock (gate)
            {
                var m = FindLocked(key);
                if (m == null || !change(m)) return false;
                SaveLocked(m);
                return true;
            }
        }

        /// <summary>Registers a new item as pending; throws when the key or the parent is not acceptable.</summary>
        public void Insert(ItemMeta m)
        {
            lock (gate)
            {
                if (string.IsNullOrEmpty(m.Key)) throw new InvalidOperationException("ITEMKEY is empty");
                if (!IsUsableKey(m.Key)) throw new InvalidOperationException("ITEMKEY '" + m.Key + "' cannot be stored");
                if (File.Exists(MetaPath(m.Key))) throw new InvalidOperationException("item '" + m.Key + "' already exists");
                if (!IsFolder(m.ParentKey) && !IsStored(m.ParentKey))
                    throw new InvalidOperationException("parent '" + m.ParentKey + "' is neither a folder nor a document");
                pending[m.Key] = m;
            }
        }

        /// <summary>Stored byte count of an item, 0 when it has none.</summary>
        public long Size(string key)
        {
            return IsStored(key) && File.Exists(BinPath(key)) ? new FileInfo(BinPath(key)).Length : 0;
        }

        /// <summary>Moves the finished file FROM into the item's bytes and writes a pending item's metadata.</summary>
        public void Commit(string key, string from)
        {
            lock (gate)
            {
                var m = FindLocked(key);
                if (m == null) { File.Delete(from); throw new InvalidOperationException("unknown item '" + key + "'"); }
                File.Move(from, BinPath(key), true);
                if (pending.Remove(key)) SaveLocked(m);
            }
        }

        // ---- uploads: a token names a part file in uploads/ ----

        public string StartUpload(string key)
        {
            lock (gate)
            {
                if (FindLocked(key) == null) throw new InvalidOperationException("unknown item '" + key + "'");
                string token = NewToken();
                File.WriteAllBytes(PartPath(token), Array.Empty<byte>());
                uploads[token] = key;
                return token;
            }
        }

        string PartPath(string token) => Path.Combine(UploadsDir, token + ".part");

        /// <summary>True when TOKEN is a running upload for KEY.</summary>
        public bool IsUpload(string token, string key)
        {
            lock (gate) return token != null && uploads.TryGetValue(token, out var k) && k == key;
        }

        public bool WritePart(string key, string token, byte[] part, long offset)
        {
            if (part == null || offset < 0) return false;
            lock (gate)
            {
                if (!IsUpload(token, key)) return false;
                using (var fs = new FileStream(PartPath(token), FileMode.Open, FileAccess.Write))
                {
                    fs.Position = offset;
                    fs.Write(part, 0, part.Length);
                }
                return true;
            }
        }

        /// <summary>Ends an upload; with PACKED the part file is a Dz (GZip) container and is unpacked into the item.</summary>
        public void FinishUpload(string key, string token, bool packed)
        {
            string part;
            lock (gate)
            {
                if (!IsUpload(token, key)) throw new InvalidOperationException("no upload '" + token + "' for '" + key + "'");
                uploads.Remove(token);
                part = PartPath(token);
            }
            string unpacked = part + ".out";
            try
            {
                if (packed)
                {
                    Unpack(part, unpacked);
                    Commit(key, unpacked);
                }
                else
                {
                    Commit(key, part);
                }
            }
            finally
            {
                File.Delete(part);
                File.Delete(unpacked);
            }
        }

        /// <summary>Drops an upload token and its part file.</summary>
        public void DropUpload(string token)
        {
            lock (gate)
            {
                if (token != null && uploads.Remove(token)) File.Delete(PartPath(token));
            }
        }

        public string UploadPartPath(string token) => PartPath(token);

        /// <summary>
        /// Unpacks a Dz (GZip) container.
        /// </summary>
        static void Unpack(string source, string target)
        {
            using (var input = File.OpenRead(source))
            {
                if (input.Length < 18 || input.ReadByte() != 0x1f || input.ReadByte() != 0x8b)
                    throw new InvalidDataException("the upload is no Dz (GZip) container");
                input.Position = 0;
            }
            using (var input = File.OpenRead(source))
            using (var gz = new GZipStream(input, CompressionMode.Decompress))
            using (var output = new FileStream(target, FileMode.Create, FileAccess.Write))
                gz.CopyTo(output);
        }

        /// <summary>Packs SOURCE into a Dz (GZip) container at TARGET.</summary>
        public static void Pack(string source, string target)
        {
            using (var input = File.OpenRead(source))
            using (var output = new FileStream(target, FileMode.Create, FileAccess.Write))
            using (var gz = new GZipStream(output, CompressionMode.Compress))
                input.CopyTo(gz);
        }
    }
}
