// Stand-in for the document server (runs on this machine only): the web methods that the ODMA
// dialogs (FenbeTra) call, on the users, books, item profiles and items of OdmaSeed.xml and on
// the items the dialogs register (STORE/records/KEY.xml, all fields of one item).
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Text;
using System.Xml.Linq;
using System.Xml.Serialization;

namespace DocumentServerStandIn
{
    public partial interface IDornenoDirect
    {
        [OperationContract(Action = Ns + "IsDornenoDirectUser")]
        [return: MessageParameter(Name = "IsDornenoDirectUserResult")]
        bool IsDornenoDirectUser(string user);

        [OperationContract(Action = Ns + "ValidateToken")]
        [return: MessageParameter(Name = "ValidateTokenResult")]
        bool ValidateToken();

        [OperationContract(Action = Ns + "GetDatabaseType")]
        [return: MessageParameter(Name = "GetDatabaseTypeResult")]
        int GetDatabaseType();

        [OperationContract(Action = Ns + "HasPersonalBooks")]
        [return: MessageParameter(Name = "HasPersonalBooksResult")]
        bool HasPersonalBooks();

        [OperationContract(Action = Ns + "GetRootItemTypes")]
        [return: MessageParameter(Name = "GetRootItemTypesResult")]
        string GetRootItemTypes();


        [OperationContract(Action = Ns + "GetMaxListColumnWidth")]
        [return: MessageParameter(Name = "GetMaxListColumnWidthResult")]
        int GetMaxListColumnWidth();

        [OperationContract(Action = Ns + "GetBooks")]
        [return: MessageParameter(Name = "GetBooksResult"), XmlElement("GetBooksResult")]
        DataSet GetBooks(string parentKey, string itemTypeKey, string neededRights);


        [OperationContract(Action = Ns + "GetWordListKeyFromBookKey")]
        [return: MessageParameter(Name = "GetWordListKeyFromBookKeyResult")]
        string GetWordListKeyFromBookKey(string bookKey);


        [OperationContract(Action = Ns + "GetItemProfile")]
        [return: MessageParameter(Name = "GetItemProfileResult"), XmlElement("GetItemProfileResult")]
        DataSet GetItemProfile(string bookKey, bool listView, bool formView);

        [OperationContract(Action = Ns + "GetItemProfileByKey")]
        [return: MessageParameter(Name = "GetItemProfileByKeyResult"), XmlElement("GetItemProfileByKeyResult")]
        DataSet GetItemProfileByKey(string profileKey, bool listView, bool formView);

        [OperationContract(Action = Ns + "GetListItems")]
        [return: MessageParameter(Name = "GetListItemsResult"), XmlElement("GetListItemsResult")]
        DataSet GetListItems(string fields, string filter, string processName, bool isSaveForm);

        [OperationContract(Action = Ns + "GetBlobItems")]
        [return: MessageParameter(Name = "GetBlobItemsResult")]
        string GetBlobItems(string documentKey, string processName);

        [OperationContract(Action = Ns + "GetPDFFileName")]
        [return: MessageParameter(Name = "GetPDFFileNameResult")]
        string GetPDFFileName(string itemKey);


        [OperationContract(Action = Ns + "ValidateItem")]
        [return: MessageParameter(Name = "ValidateItemResult")]
        bool ValidateItem(string itemsXml, ref string warning);


        [OperationContract(Action = Ns + "MayCheckInOutItem")]
        [return: MessageParameter(Name = "MayCheckInOutItemResult")]
        int MayCheckInOutItem(string docKey);

        [OperationContract(Action = Ns + "UpdateCheckInOutStatus")]
        void UpdateCheckInOutStatus(string docKey, bool checkOut);

        [OperationContract(Action = Ns + "GetCheckOutAlert")]
        [return: MessageParameter(Name = "GetCheckOutAlertResult")]
        string GetCheckOutAlert(string itemKey);

        [OperationContract(Action = Ns + "GetAuthor")]
        [return: MessageParameter(Name = "GetAuthorResult")]
        string GetAuthor(string itemKey);

    }

    public sealed partial class DornenoDirect
    {
        static readonly string SeedFile = Path.Combine(AppContext.BaseDirectory, "OdmaSeed.xml");
        static readonly XElement Seed = XElement.Load(SeedFile);

        static IEnumerable<XElement> SeedRows(string group) => Seed.Elements(group).Elements();

        static string A(XElement e, string name) => ((string)e.Attribute(name) ?? "").Trim();

        static string F(XElement item, string field) => ((string)item?.Element(field) ?? "").Trim();

        static bool Same(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);

        /// <summary>The password a user has: OdmaSeed.xml's users, then lines "NAME PASSWORD" of STORE/users.txt; null for none.</summary>
        string PasswordOf(string user)
        {
            string found = SeedRows("USERS").Where(u => Same(A(u, "NAME"), user)).Select(u => A(u, "PASSWORD")).FirstOrDefault();
            string file = Path.Combine(store.Root, "users.txt");
            if (found == null && File.Exists(file))
                found = File.ReadAllLines(file).Select(l => l.Trim().Split(' ', 2))
                    .Where(p => Same(p[0], user)).Select(p => p.Length > 1 ? p[1] : "").FirstOrDefault();
            return found;
        }

        /// <summary>The client sends the password as hex digits, each byte mixed with the key "DORNENO" and its position.</summary>
        static string Decrypt(string hex)
        {
            const string key = "DORNENO";
            if (string.IsNullOrEmpty(hex) || hex.Length % 2 != 0) return "";
            var bytes = new byte[hex.Length / 2];
            for (int i = 0; i < bytes.Length; i++)
            {
                if (!byte.TryParse(hex.AsSpan(i * 2, 2), System.Globalization.NumberStyles.AllowHexSpecifier, null, out byte b)) return "";
                bytes[i] = (byte)(b ^ (byte)(key[i % key.Length] + i * 7));
            }
            return Encoding.UTF8.GetString(bytes);
        }

        /// <summary>Login's answer: 1 known user with the right password, 2 unknown user, 4 wrong password.</summary>
        int CheckLogin(string user, string password)
        {
            string expected = PasswordOf(user);
            if (expected == null) return 2;
            return expected == Decrypt(password) ? 1 : 4;
        }

        /// <summary>A known user; under single logon the client is that user from now on, as after Login.</summary>
        public bool IsDornenoDirectUser(string user)
        {
            if (string.IsNullOrEmpty(user) || PasswordOf(user) == null) return false;
            if (store.Option("UseSingleLogon") && string.IsNullOrEmpty(session.User)) store.SetUser(session, user);
            return true;
        }

        public bool ValidateToken() => User.Length > 0;

        public int GetDatabaseType() => 1; // MSSQL

        public bool HasPersonalBooks() => false;

        public string GetRootItemTypes() => "|" + string.Join("|", SeedRows("ITEMTYPES").Select(t => A(t, "ITEM_KEY"))) + "|";

        public int GetMaxListColumnWidth() => 60;

        static XElement Book(string key) => SeedRows("BOOKS").FirstOrDefault(b => Same(A(b, "ITEM_KEY"), key));

        /// <summary>One table of rows: a column per attribute or child element that any row has, plus COLUMNS.</summary>
        static DataSet Table(string tableName, IEnumerable<XElement> rows, params string[] columns)
        {
            var ds = new DataSet("NewDataSet");
            var t = ds.Tables.Add(tableName);
            foreach (string c in columns) t.Columns.Add(c);
            foreach (var row in rows)
            {
                var r = t.NewRow();
                foreach (var (name, value) in row.Attributes().Select(x => (x.Name.LocalName, x.Value))
                             .Concat(row.Elements().Select(x => (x.Name.LocalName, x.Value))))
                {
                    if (!t.Columns.Contains(name)) t.Columns.Add(name);
                    r[name] = value;
                }
                t.Rows.Add(r);
            }
            return ds;
        }

        public DataSet GetBooks(string parentKey, string itemTypeKey, string neededRights) =>
            Table("BOOKS", SeedRows("BOOKS").Where(b => Same(A(b, "IT_PARENT_KEY"), parentKey)),
                "ITEM_KEY", "TEXT1", "ITEMTYPE_KEY2", "NUM1", "METADATABOOKKEY", "BOOKPROPERTY");

        public string GetWordListKeyFromBookKey(string bookKey) => "";

        static readonly string[] ProfileColumns =
        {
            "FIELD", "DECOSSTRING", "MANDATORY", "USED_LEN", "DISPLAY_WIDTH_FORM", "MAX_ONE_TABLEVALUE", "READONLY",
            "TABLEVALUES", "DEFAULT_IS_MACRO", "DEFAULTVALUE", "TABLE_LEVEL", "TABLE_KEY", "ITEMPROFILE_KEY", "LIST_SEQUENCE", "DISPLAY_WIDTH_LIST", "INPUTMASK",
        };

        /// <summary>The fields of a profile; with LISTVIEW only those shown in lists.</summary>
        static IEnumerable<XElement> ProfileFields(string profileKey, bool listView) =>
            SeedRows("PROFILES").Where(p => Same(A(p, "KEY"), profileKey)).Elements("FIELD")
                .Where(f => !listView || A(f, "LIST") == "1");

        static string ProfileOf(string bookKey) => A(Book(bookKey) ?? new XElement("X"), "PROFILE");

        public DataSet GetItemProfile(string bookKey, bool listView, bool formView) => GetItemProfileByKey(ProfileOf(bookKey), listView, formView);

        public DataSet GetItemProfileByKey(string profileKey, bool listView, bool formView) =>
            Table("ITEMPROFILE", ProfileFields(profileKey, listView), ProfileColumns);

        /// <summary>
        /// The items that meet FILTER, a where clause as SqlCondition reads it ("A.IT_PARENT_KEY =
        /// 'X'", "UPPER(I.TEXT3) LIKE '%A%'", "F IS NULL", "(c OR c)"), with ITEM_KEY and the FIELDS.
        /// </summary>
        public DataSet GetListItems(string fields, string filter, string processName, bool isSaveForm)
        {
            if (processName == "ADDRESSCONTACTLOOKUP") return AddressContactList(fields, filter);
            var columns = (fields ?? "").Split(',').Select(f => Unprefixed(f.Trim())).Where(f => f.Length > 0);
            var rows = Records().Where(r => SqlCondition.Holds(filter, r)).ToList();
            var ds = Table("ITEM", Enumerable.Empty<XElement>(), new[] { "ITEM_KEY" }.Concat(columns).Distinct().ToArray());
            foreach (var r in rows)
                ds.Tables[0].Rows.Add(ds.Tables[0].Columns.Cast<DataColumn>().Select(c => (object)F(r, c.ColumnName)).ToArray());
            return ds;
        }

        static string Unprefixed(string field)
        {
            field = field.Trim();
            if (field.StartsWith("UPPER(", StringComparison.OrdinalIgnoreCase) && field.EndsWith(")")) field = field.Substring(6, field.Length - 7);
            return field.Contains('.') ? field.Substring(field.IndexOf('.') + 1) : field;
        }

        /// <summary>
        /// The files (BLOB items) of a document, as &lt;ITEMS&gt;&lt;ITEM&gt; with their fields, FILENAME
        /// (the stored file name) and SUBJECT2 (the stored file name where the client gave none).
        /// </summary>
        public string GetBlobItems(string documentKey, string processName) =>
            new XElement("ITEMS", Records().Where(r => F(r, "IT_PARENT_KEY") == documentKey && Same(F(r, "ITEMTYPE_KEY"), "BLOB")).Select(r =>
            {
                var row = new XElement(r);
                string file = store.Find(F(r, "ITEM_KEY"))?.FileName ?? "";
                row.SetElementValue("FILENAME", file);
                if (F(r, "SUBJECT2").Length == 0) row.SetElementValue("SUBJECT2", file);
                return row;
            })).ToString(SaveOptions.DisableFormatting);

        // ---- items the dialogs register ----

        string RecordPath(string key) => Path.Combine(store.Root, "records", key + ".xml");

        /// <summary>All fields of an item (seeded or registered), null when there is none.</summary>
        XElement Record(string key)
        {
            var seeded = SeedRows("ITEMS").FirstOrDefault(i => F(i, "ITEM_KEY") == key);
            if (seeded != null || !Store.IsUsableKey(key) || !File.Exists(RecordPath(key))) return seeded;
            lock (store) return XElement.Load(RecordPath(key));
        }

        void SaveRecord(XElement item)
        {
            lock (store)
            {
                Directory.CreateDirectory(Path.Combine(store.Root, "records"));
                item.Save(RecordPath(F(item, "ITEM_KEY")));
            }
        }

        IEnumerable<XElement> Records()
        {
            string dir = Path.Combine(store.Root, "records");
            var saved = Directory.Exists(dir) ? Directory.GetFiles(dir, "*.xml").Select(f => Record(Path.GetFileNameWithoutExtension(f))) : Enumerable.Empty<XElement>();
            return SeedRows("ITEMS").Concat(saved.Where(r => r != null));
        }

        /// <summary>"warnings||errors" of the items: an unknown book, a mandatory field of its profile left empty.</summary>
        static string Problems(XElement items)
        {
            var errors = new List<string>();
            foreach (var item in items.Elements("ITEM").Where(i => !Same(F(i, "ITEMTYPE_KEY"), "BLOB")))
            {
                string book = F(item, "IT_PARENT_KEY");
                if (Book(book) == null) { errors.Add("unknown book '" + book + "'"); continue; }
                foreach (var field in ProfileFields(ProfileOf(book), false).Where(f => A(f, "MANDATORY") == "1"))
                    if (F(item, A(field, "FIELD")).Length == 0) errors.Add(A(field, "DECOSSTRING") + " is mandatory");
            }
            return errors.Count == 0 ? "" : "||" + string.Join(Environment.NewLine, errors);
        }

        public bool ValidateItem(string itemsXml, ref string warning)
        {
            XElement items;
            try { items = XElement.Parse(itemsXml ?? ""); }
            catch (Exception ex) { warning = "||" + ex.Message; return false; }
            warning = Problems(items);
            return warning.Length == 0;
        }

        /// <summary>
        /// Registers "&lt;ITEMS&gt;&lt;ITEM&gt;...": a document gets the next sequence number of its
        /// book; a BLOB item is the file of its document and waits for its bytes like any upload.
        /// </summary>
        void InsertItems(XElement items, string extension)
        {
            string problems = Problems(items);
            if (problems.Length > 0) throw Fault(problems.Substring(2));
            foreach (var item in items.Elements("ITEM"))
            {
                string key = F(item, "ITEM_KEY"), parent = F(item, "IT_PARENT_KEY");
                if (!Store.IsUsableKey(key) || Record(key) != null) throw Fault("item '" + key + "' cannot be registered");
                if (F(item, "ITEM_CREATED") == "%NOW%") item.SetElementValue("ITEM_CREATED", DateTime.Now.ToString("s"));
                foreach (var field in item.Elements().Where(f => f.Value.StartsWith("CONVERT(", StringComparison.OrdinalIgnoreCase)))
                    field.Value = SqlCondition.Evaluate(field.Value, item);
                if (F(item, "IT_SEQUENCE") == "%NEWSEQUENCE%")
                    lock (store)
                        item.SetElementValue("IT_SEQUENCE", 1 + Records().Where(r => F(r, "IT_PARENT_KEY") == parent)
                            .Select(r => int.TryParse(F(r, "IT_SEQUENCE"), out int n) ? n : 0).DefaultIfEmpty(0).Max());
                if (Same(F(item, "ITEMTYPE_KEY"), "BLOB"))
                {
                    var document = Record(parent) ?? throw Fault("unknown document '" + parent + "'");
                    string name = F(item, "SUBJECT2").Length > 0 ? F(item, "SUBJECT2") : F(document, "SUBJECT1");
                    try
                    {
                        store.Insert(new ItemMeta
                        {
                            Key = key, ParentKey = parent, FileName = name + extension, Subject = F(document, "SUBJECT1"),
                            Template = F(item, "TEXT7"), Extension = extension ?? "", Author = User, Date = DateTime.Now.ToString("yyyy-MM-dd"),
                        });
                    }
                    catch (InvalidOperationException ex) { throw Fault(ex.Message); }
                }
                else
                {
                    store.Register(new ItemMeta { Key = key, ParentKey = parent, Subject = F(item, "SUBJECT1"), Author = User, Date = DateTime.Now.ToString("yyyy-MM-dd") });
                }
                SaveRecord(item);
            }
        }

        // ---- check-in and check-out: the user who checked an item out is its field CHECKEDOUTBY ----

        /// <summary>The record that carries the check-out: the document itself, also for one of its files.</summary>
        XElement CheckOutRecord(string key)
        {
            var record = Record(key);
            return record != null && Same(F(record, "ITEMTYPE_KEY"), "BLOB") ? Record(F(record, "IT_PARENT_KEY")) : record;
        }

        public int MayCheckInOutItem(string docKey)
        {
            var record = CheckOutRecord(docKey);
            if (record == null) return 0;
            string by = F(record, "CHECKEDOUTBY");
            return by.Length == 0 ? 1 : Same(by, User) ? 2 : 3;
        }

        public void UpdateCheckInOutStatus(string docKey, bool checkOut)
        {
            var record = CheckOutRecord(docKey) ?? throw Fault("unknown item '" + docKey + "'");
            string by = F(record, "CHECKEDOUTBY");
            if (by.Length > 0 && !Same(by, User)) throw Fault("checked out by " + by);
            record.SetElementValue("CHECKEDOUTBY", checkOut ? User : null);
            SaveRecord(record);
        }

        public string GetCheckOutAlert(string itemKey)
        {
            string by = F(CheckOutRecord(itemKey), "CHECKEDOUTBY");
            return by.Length > 0 && !Same(by, User) ? "Checked out by " + by : "";
        }

        public string GetAuthor(string itemKey) => Item(itemKey).Author;

        /// <summary>The file name of the item's PDF rendition: its own name when the stored file is a PDF, else "".</summary>
        public string GetPDFFileName(string itemKey)
        {
            var m = Item(itemKey); // faults for an unknown item
            return Same(m.Extension, ".pdf") ? Path.ChangeExtension(m.FileName, ".pdf") : "";
        }
    }

    public sealed partial class Store
    {
        /// <summary>Keeps the item's stored bytes as its next version, versions/KEY.N.bin (N from 1), before new bytes replace them.</summary>
        public void KeepVersion(string key)
        {
            lock (gate)
            {
                if (!IsStored(key) || !File.Exists(BinPath(key))) return;
                string dir = Path.Combine(Root, "versions");
                Directory.CreateDirectory(dir);
                int n = 1;
                while (File.Exists(Path.Combine(dir, key + "." + n + ".bin"))) n++;
                File.Copy(BinPath(key), Path.Combine(dir, key + "." + n + ".bin"));
            }
        }

        /// <summary>Stores an item that has no bytes of its own (a document whose files are its children).</summary>
        public void Register(ItemMeta m)
        {
            lock (gate)
            {
                if (!IsUsableKey(m.Key) || FindLocked(m.Key) != null) throw new InvalidOperationException("item '" + m.Key + "' cannot be registered");
                SaveLocked(m);
            }
        }
    }
}
