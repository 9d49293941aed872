// Stand-in for the document server (runs on this machine only): the web methods of the ODMA
// dialogs around related items - books of addresses, contacts and folders, lists of items under
// an SQL condition, sub-books of hierarchical books, the drop-down lists of related-item fields,
// e-mail related data, postcodes - and of the attributes dialog (subject, visibility), on the seed
// of OdmaSeed.xml and the store.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using System.Xml.Serialization;

namespace DocumentServerStandIn
{
    public partial interface IDornenoDirect
    {
        [OperationContract(Action = Ns + "GetItemVisible")]
        [return: MessageParameter(Name = "GetItemVisibleResult")]
        string GetItemVisible(string itemKey);

        [OperationContract(Action = Ns + "SetItemVisible")]
        void SetItemVisible(string itemKey, string visible);

        [OperationContract(Action = Ns + "SetFileSubject")]
        void SetFileSubject(string itemKey, string subject);

        [OperationContract(Action = Ns + "GetAddressBooks")]
        [return: MessageParameter(Name = "GetAddressBooksResult")]
        string GetAddressBooks();

        [OperationContract(Action = Ns + "GetFolderBooks")]
        [return: MessageParameter(Name = "GetFolderBooksResult")]
        string GetFolderBooks();

        [OperationContract(Action = Ns + "GetBooksAsXML")]
        [return: MessageParameter(Name = "GetBooksAsXMLResult")]
        string GetBooksAsXML(string itemTypeKey, string neededRights);

        [OperationContract(Action = Ns + "GetHierarchicalBookListItems")]
        [return: MessageParameter(Name = "GetHierarchicalBookListItemsResult"), XmlElement("GetHierarchicalBookListItemsResult")]
        DataSet GetHierarchicalBookListItems(string bookKey, bool deepestLevel, string[] columns, string[] filters, string fields, string filter, string processName, string prefix, bool hideProcessed);

        [OperationContract(Action = Ns + "GetAddressContactProfile")]
        [return: MessageParameter(Name = "GetAddressContactProfileResult"), XmlElement("GetAddressContactProfileResult")]
        DataSet GetAddressContactProfile(string bookKey);

        [OperationContract(Action = Ns + "GetSubBooks")]
        [return: MessageParameter(Name = "GetSubBooksResult"), XmlElement("GetSubBooksResult")]
        DataSet GetSubBooks(string parentKey, string exclusiveFolderKey);

        [OperationContract(Action = Ns + "SearchSubBooks")]
        [return: MessageParameter(Name = "SearchSubBooksResult"), XmlElement("SearchSubBooksResult")]
        DataSet SearchSubBooks(string bookKey, string filter, int level, int maxResults);

        [OperationContract(Action = Ns + "GetItemTimeStamp")]
        [return: MessageParameter(Name = "GetItemTimeStampResult")]
        string GetItemTimeStamp(string itemKey);

        [OperationContract(Action = Ns + "LoadTableInBooksHierarchy")]
        [return: MessageParameter(Name = "LoadTableInBooksHierarchyResult"), XmlElement("LoadTableInBooksHierarchyResult")]
        DataSet LoadTableInBooksHierarchy(string tableKey, string tableChildType, string text, bool largeTable, int tableLevel, string concatedValues, string parentKey, bool findFromHierarchy);

        [OperationContract(Action = Ns + "LoadTableInBook")]
        [return: MessageParameter(Name = "LoadTableInBookResult"), XmlElement("LoadTableInBookResult")]
        DataSet LoadTableInBook(string tableKey, string tableChildType, string text, bool largeTable, int tableLevel, string concatedValues, string parentKey);

        [OperationContract(Action = Ns + "LoadTable")]
        [return: MessageParameter(Name = "LoadTableResult"), XmlElement("LoadTableResult")]
        DataSet LoadTable(string tableKey, string tableChildType, string text, bool largeTable, int tableLevel, string concatedValues);

        [OperationContract(Action = Ns + "GetRelItemFieldValues")]
        [return: MessageParameter(Name = "GetRelItemFieldValuesResult")]
        string GetRelItemFieldValues(string relItemTypeKey, string relItemKey, string documentBookKey);

        [OperationContract(Action = Ns + "GetEmailRelatedData")]
        [return: MessageParameter(Name = "GetEmailRelatedDataResult")]
        string GetEmailRelatedData(string emailAddress);

        [OperationContract(Action = Ns + "FindPostCode")]
        [return: MessageParameter(Name = "FindPostCodeResult")]
        string FindPostCode(string low, string high, long houseNumber, string postCode);
    }

    public sealed partial class DornenoDirect
    {
        // ---- attributes of a stored document ----

        string VisiblePath(string key) => Path.Combine(store.Root, "visible", key + ".txt");

        /// <summary>The flag the attributes dialog last set ("1" or "0"), "0" for none yet.</summary>
        public string GetItemVisible(string itemKey)
        {
            Item(itemKey);
            lock (store) return File.Exists(VisiblePath(itemKey)) ? File.ReadAllText(VisiblePath(itemKey)) : "0";
        }

        public void SetItemVisible(string itemKey, string visible)
        {
            Item(itemKey);
            if (visible != "0" && visible != "1") throw Fault("visibility must be 1 or 0");
            lock (store)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(VisiblePath(itemKey)));
                File.WriteAllText(VisiblePath(itemKey), visible);
            }
        }

        public void SetFileSubject(string itemKey, string subject)
        {
            if (!store.Update(itemKey, m => { m.Subject = subject ?? ""; return true; })) throw Fault("unknown item '" + itemKey + "'");
        }

        // ---- books ----

        static bool IsBookKey(string key) => Book(key) != null;

        /// <summary>The books of an item type (ITEMTYPE_KEY2) that head their tree, as BOOK elements.</summary>
        static IEnumerable<XElement> RootBooks(string itemType) =>
            SeedRows("BOOKS").Where(b => Same(A(b, "ITEMTYPE_KEY2"), itemType) && !IsBookKey(A(b, "IT_PARENT_KEY")));

        static string BooksXml(IEnumerable<XElement> books) =>
            new XElement("BOOKS", books.Select(b => new XElement("BOOK",
                new[] { "ITEM_KEY", "TEXT1", "BOL3", "BOL4", "NUM1", "RIGHTS" }.Select(c => new XElement(c, A(b, c))))))
            .ToString(SaveOptions.DisableFormatting);

        /// <summary>Address books, then the CONTACTS entry and the contact books after it.</summary>
        public string GetAddressBooks() =>
            BooksXml(RootBooks("ADDRESS").Append(new XElement("BOOK", new XAttribute("ITEM_KEY", "CONTACTS"), new XAttribute("TEXT1", "Contacts")))
                .Concat(RootBooks("CONTACT")));

        public string GetFolderBooks() => BooksXml(RootBooks("FOLDER"));

        public string GetBooksAsXML(string itemTypeKey, string neededRights) => BooksXml(RootBooks(itemTypeKey));

        static IEnumerable<XElement> SubBooks(string parentKey) => SeedRows("BOOKS").Where(b => Same(A(b, "IT_PARENT_KEY"), parentKey));

        public DataSet GetSubBooks(string parentKey, string exclusiveFolderKey) =>
            Table("SUBBOOKS", SubBooks(parentKey).Where(b => exclusiveFolderKey is null or "" || Same(A(b, "ITEM_KEY"), exclusiveFolderKey))
                .Select(b => new XElement("BOOK", new XAttribute("DISPLAYMEMBER", A(b, "TEXT1")), new XAttribute("VALUEMEMBER", A(b, "ITEM_KEY")),
                    new XAttribute("CHILDS", SubBooks(A(b, "ITEM_KEY")).Count()))),
                "DISPLAYMEMBER", "VALUEMEMBER", "CHILDS");

        /// <summary>The books below BOOKKEY at any depth that fit the condition; BOOKDEPARTMENT is the path of keys above each, from BOOKKEY.</summary>
        public DataSet SearchSubBooks(string bookKey, string filter, int level, int maxResults)
        {
            var found = new List<XElement>();
            void Walk(string parent, string path)
            {
                foreach (var b in SubBooks(parent))
                {
                    var row = new XElement("BOOK", new XElement("ITEM_KEY", A(b, "ITEM_KEY")), new XElement("TEXT1", A(b, "TEXT1")),
                        new XElement("BOOKNAME", A(b, "TEXT1")), new XElement("BOOKDEPARTMENT", path));
                    if (SqlCondition.Holds(filter, row)) found.Add(row);
                    Walk(A(b, "ITEM_KEY"), path + "|" + A(b, "ITEM_KEY"));
                }
            }
            Walk(bookKey, bookKey);
            return Table("SUBBOOKS", found.Take(maxResults > 0 ? maxResults : int.MaxValue), "ITEM_KEY", "BOOKNAME", "BOOKDEPARTMENT");
        }

        // ---- lists of items ----

        /// <summary>The ROWS that KEEP takes, with the fields asked for ("A.TEXT1, A.ITEM_KEY AS KEY").</summary>
        static DataSet List(string fields, IEnumerable<XElement> rows, Func<XElement, bool> keep)
        {
            var columns = (fields ?? "").Split(',').Select(f => f.Trim()).Where(f => f.Length > 0).Select(f =>
            {
                var parts = Regex.Split(f, @"\s+AS\s+", RegexOptions.IgnoreCase);
                return (From: parts[0], To: SqlCondition.Column(parts[^1]));
            }).ToList();
            return Table("ITEM", rows.Where(keep).Select(r => new XElement("ITEM", columns.Select(c => new XElement(c.To, SqlCondition.Value(r, c.From))))),
                columns.Select(c => c.To).Distinct().ToArray());
        }

        DataSet List(string fields, Func<XElement, bool> keep) => List(fields, Records(), keep);

        /// <summary>
        /// The contacts with their address (the address lookup): A is the address, I the contact, R
        /// their relation (PARENT_KEY, CHILD_KEY, CHILD_TYPE); a contact's address is its ADDRESSKEY.
        /// </summary>
        DataSet AddressContactList(string fields, string filter)
        {
            var all = Records().ToList();
            var pairs = all.Where(c => Same(F(c, "ITEMTYPE_KEY"), "CONTACT")).SelectMany(c => all
                .Where(a => Same(F(a, "ITEMTYPE_KEY"), "ADDRESS") && F(a, "ITEM_KEY") == F(c, "ADDRESSKEY")).Select(a => new XElement("ROW",
                    a.Elements().Select(e => new XElement("A." + e.Name.LocalName, e.Value)),
                    c.Elements().Select(e => new XElement("I." + e.Name.LocalName, e.Value)),
                    new XElement("R.PARENT_KEY", F(a, "ITEM_KEY")), new XElement("R.CHILD_KEY", F(c, "ITEM_KEY")), new XElement("R.CHILD_TYPE", "CONTACT"))));
            return List(fields, pairs, r => SqlCondition.Holds(filter, r));
        }

        public DataSet GetAddressContactProfile(string bookKey) =>
            Table("ITEMPROFILE", ProfileFields("ADDRESS", true).Where(f => A(f, "FIELD") == "COMPANY").Concat(ProfileFields("CONTACT", true)), ProfileColumns);

        /// <summary>
        /// The items in the book and the books below it that fit the condition and contain each
        /// FILTERS text in the field of COLUMNS at the same place.
        /// </summary>
        public DataSet GetHierarchicalBookListItems(string bookKey, bool deepestLevel, string[] columns, string[] filters, string fields,
            string filter, string processName, string prefix, bool hideProcessed)
        {
            var books = BookTree(bookKey);
            columns ??= Array.Empty<string>();
            string where = string.Join(" AND ", columns.Select((c, i) => "UPPER(" + c + ") LIKE '%" + (filters?.ElementAtOrDefault(i) ?? "").ToUpperInvariant().Replace("'", "''") + "%'")
                .Prepend(string.IsNullOrWhiteSpace(filter) ? "1=1" : "(" + filter + ")"));
            return List(fields, r => books.Contains(F(r, "IT_PARENT_KEY")) && SqlCondition.Holds(where, r));
        }

        /// <summary>The book and the books below it at any depth.</summary>
        static HashSet<string> BookTree(string bookKey)
        {
            var books = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { bookKey ?? "" };
            for (int n = 0; n != books.Count;)
            {
                n = books.Count;
                books.UnionWith(SeedRows("BOOKS").Where(b => books.Contains(A(b, "IT_PARENT_KEY"))).Select(b => A(b, "ITEM_KEY")));
            }
            return books;
        }

        // ---- drop-down lists of related-item fields (company, contact, folder) ----

        /// <summary>
        /// The items a field's drop-down list offers for TABLEKEY: those of the book (with the books
        /// below it when HIERARCHY), or, for an item (a company), the contacts whose ADDRESSKEY it is.
        /// </summary>
        IEnumerable<XElement> TableItems(string tableKey, bool hierarchy)
        {
            if (IsBookKey(tableKey))
            {
                var books = hierarchy ? BookTree(tableKey) : new HashSet<string>(StringComparer.OrdinalIgnoreCase) { tableKey };
                return Records().Where(r => books.Contains(F(r, "IT_PARENT_KEY")));
            }
            if (Record(tableKey) != null) return Records().Where(r => Same(F(r, "ITEMTYPE_KEY"), "CONTACT") && F(r, "ADDRESSKEY") == tableKey);
            throw Fault("unknown table '" + tableKey + "'");
        }

        /// <summary>The text an item shows in a list: its field that comes first in the lists of its book's profile.</summary>
        static string DisplayText(XElement item) =>
            F(item, ProfileFields(ProfileOf(F(item, "IT_PARENT_KEY")), true)
                .OrderBy(f => int.TryParse(A(f, "LIST_SEQUENCE"), out int n) ? n : int.MaxValue).Select(f => A(f, "FIELD")).FirstOrDefault() ?? "ITEM_KEY");

        /// <summary>DISPLAYMEMBER (the item's text) and VALUEMEMBER (its key) of the items whose text starts with TEXT, in text order.</summary>
        DataSet DropDownTable(string tableKey, string text, bool hierarchy) =>
            Table("TABLE", TableItems(tableKey, hierarchy).Select(r => (Text: DisplayText(r), Key: F(r, "ITEM_KEY")))
                .Where(r => r.Text.StartsWith(text ?? "", StringComparison.OrdinalIgnoreCase)).OrderBy(r => r.Text, StringComparer.OrdinalIgnoreCase)
                .Select(r => new XElement("ROW", new XAttribute("DISPLAYMEMBER", r.Text), new XAttribute("VALUEMEMBER", r.Key))),
                "DISPLAYMEMBER", "VALUEMEMBER");

        /// <summary>
        /// When the list of TABLEKEY last changed, as yyyyMMddHHmmssfff: the latest write of the seed
        /// and of the registered records it lists (the client keeps the list while this stays).
        /// </summary>
        public string GetItemTimeStamp(string itemKey)
        {
            var times = TableItems(itemKey, true).Select(r => RecordPath(F(r, "ITEM_KEY"))).Append(RecordPath(itemKey))
                .Where(File.Exists).Select(File.GetLastWriteTime).Append(File.GetLastWriteTime(SeedFile));
            return times.Max().ToString("yyyyMMddHHmmssfff", CultureInfo.InvariantCulture);
        }

        /// <summary>The list of the book and, with FINDFROMHIERARCHY, of the books below it; levels are of word tables, which the seed has not.</summary>
        public DataSet LoadTableInBooksHierarchy(string tableKey, string tableChildType, string text, bool largeTable, int tableLevel, string concatedValues,
            string parentKey, bool findFromHierarchy) => DropDownTable(tableKey, text, findFromHierarchy);

        public DataSet LoadTableInBook(string tableKey, string tableChildType, string text, bool largeTable, int tableLevel, string concatedValues, string parentKey) =>
            DropDownTable(tableKey, text, false);

        public DataSet LoadTable(string tableKey, string tableChildType, string text, bool largeTable, int tableLevel, string concatedValues) =>
            DropDownTable(tableKey, text, false);

        /// <summary>"FIELD=value|..." of the related item's fields that the document book's profile has.</summary>
        public string GetRelItemFieldValues(string relItemTypeKey, string relItemKey, string documentBookKey)
        {
            var item = Record(relItemKey);
            if (item == null || !Same(F(item, "ITEMTYPE_KEY"), relItemTypeKey)) return "";
            return string.Concat(ProfileFields(ProfileOf(documentBookKey), false).Select(f => A(f, "FIELD"))
                .Where(f => F(item, f).Length > 0).Select(f => f + "=" + F(item, f) + "|"));
        }

        /// <summary>
        /// The addresses and contacts whose EMAIL1 is one of the addresses sent ("Name &lt;address&gt;",
        /// lists "a; b"): each ADDRESS with its matching CONTACTs as children (a contact belongs to
        /// the address of its ADDRESSKEY field).
        /// </summary>
        public string GetEmailRelatedData(string emailAddress)
        {
            var addresses = Regex.Matches(emailAddress ?? "", @"[^\s<>;,]+@[^\s<>;,]+").Select(m => m.Value).ToList();
            var matching = Records().Where(r => F(r, "EMAIL1").Length > 0 && addresses.Any(a => Same(F(r, "EMAIL1"), a))).ToList();
            var contacts = matching.Where(r => Same(F(r, "ITEMTYPE_KEY"), "CONTACT")).ToList();
            var addressKeys = matching.Where(r => Same(F(r, "ITEMTYPE_KEY"), "ADDRESS")).Select(r => F(r, "ITEM_KEY"))
                .Concat(contacts.Select(c => F(c, "ADDRESSKEY"))).Where(k => k.Length > 0).Distinct().ToList();
            if (addressKeys.Count == 0 && contacts.Count == 0) return "";
            return new XElement("RELATEDDATA", new XElement("MULTICON", new XAttribute("VALUE", "0")),
                addressKeys.Select(k => Record(k)).Where(a => a != null).Select(a => new XElement("ADDRESS",
                    new XAttribute("ADDRESSKEY", F(a, "ITEM_KEY")), new XAttribute("ADDRESSVAL", F(a, "COMPANY")),
                    contacts.Where(c => F(c, "ADDRESSKEY") == F(a, "ITEM_KEY")).Select(c => new XElement("CONTACT",
                        new XAttribute("CONTACTKEY", F(c, "ITEM_KEY")), new XAttribute("CONTACTVAL", F(c, "SURNAME")),
                        new XAttribute("CONTACTTOOLTIP", F(c, "TEXT5")))))))
                .ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>
        /// LOW is postcode (6), side (1: even "1", odd "0") and "00000", HIGH the same with the house
        /// number: the street of the seeded POSTCODE of that postcode and side whose range holds it.
        /// </summary>
        public string FindPostCode(string low, string high, long houseNumber, string postCode)
        {
            if ((low ?? "").Length < 7) return "";
            string zip = low.Substring(0, 6), side = low.Substring(6, 1);
            var p = SeedRows("POSTCODES").FirstOrDefault(r => Same(A(r, "ZIP").Replace(" ", ""), zip) && A(r, "EVEN") == side
                && long.TryParse(A(r, "FROM"), out long from) && long.TryParse(A(r, "TO"), out long to) && from <= houseNumber && houseNumber <= to);
            return p == null ? "" : "ZIPCODE=" + A(p, "ZIP") + "|MAILADDRESS=" + A(p, "STREET") + " " + postCode + "|MAILCITY=" + A(p, "CITY") + "|";
        }
    }

    /// <summary>
    /// The SQL conditions the dialogs send: AND, OR, NOT, parentheses; =, &lt;&gt;, &lt;, &gt;, &lt;=,
    /// &gt;=, LIKE, IS [NOT] NULL; UPPER(x), CONVERT(datetime, 'text', style) (the date it names,
    /// as style 120 writes it); columns with or without a table prefix (A.TEXT1), each read from
    /// the item's field of that name. Numbers compare as numbers, dates as dates.
    /// </summary>
    static class SqlCondition
    {
        static readonly Regex Token = new(@"\s*('(?:[^']|'')*'|<>|<=|>=|[=<>(),]|[A-Za-z_][\w.]*|-?\d+(?:\.\d+)?)", RegexOptions.Compiled);

        public static string Column(string name) => name.Trim().Substring(name.Trim().LastIndexOf('.') + 1).ToUpperInvariant();

        /// <summary>The field of that name (A.TEXT1), else of the name without its prefix (TEXT1); "" for none.</summary>
        public static string Value(XElement item, string name) =>
            ((string)(item.Element(name.Trim().ToUpperInvariant()) ?? item.Element(Column(name))) ?? "").Trim();

        public static bool Holds(string condition, XElement item)
        {
            if (string.IsNullOrWhiteSpace(condition)) return true;
            var tokens = Tokens(condition);
            int i = 0;
            bool result = Or(tokens, ref i, item);
            if (i != tokens.Count) throw new FaultException("condition cannot be read at: " + tokens[i]);
            return result;
        }

        /// <summary>The value that one operand of a condition gives, such as a field's CONVERT(datetime, '2026-12-15 00:00', 120).</summary>
        public static string Evaluate(string expression, XElement item)
        {
            var tokens = Tokens(expression);
            int i = 0;
            string result = Operand(tokens, ref i, item);
            if (i != tokens.Count) throw new FaultException("value cannot be read at: " + tokens[i]);
            return result;
        }

        static List<string> Tokens(string condition)
        {
            var tokens = new List<string>();
            int at = 0;
            for (Match m = Token.Match(condition); m.Success && m.Index == at; m = m.NextMatch()) { tokens.Add(m.Groups[1].Value); at = m.Index + m.Length; }
            if (condition.Substring(at).Trim().Length > 0) throw new FaultException("condition cannot be read at: " + condition.Substring(at));
            return tokens;
        }

        static bool Is(List<string> t, int i, string word) => i < t.Count && string.Equals(t[i], word, StringComparison.OrdinalIgnoreCase);

        static void Expect(List<string> t, ref int i, string word)
        {
            if (!Is(t, i, word)) throw new FaultException("condition: '" + word + "' expected");
            i++;
        }

        static bool Or(List<string> t, ref int i, XElement item)
        {
            bool r = And(t, ref i, item);
            while (Is(t, i, "OR")) { i++; r |= And(t, ref i, item); }
            return r;
        }

        static bool And(List<string> t, ref int i, XElement item)
        {
            bool r = Not(t, ref i, item);
            while (Is(t, i, "AND")) { i++; r &= Not(t, ref i, item); }
            return r;
        }

        static bool Not(List<string> t, ref int i, XElement item)
        {
            if (Is(t, i, "NOT")) { i++; return !Not(t, ref i, item); }
            if (Is(t, i, "("))
            {
                i++;
                bool r = Or(t, ref i, item);
                Expect(t, ref i, ")");
                return r;
            }
            string left = Operand(t, ref i, item);
            if (Is(t, i, "IS"))
            {
                i++;
                bool not = Is(t, i, "NOT");
                if (not) i++;
                Expect(t, ref i, "NULL");
                return (left.Length == 0) != not;
            }
            if (Is(t, i, "LIKE"))
            {
                i++;
                string pattern = "^" + Regex.Escape(Operand(t, ref i, item)).Replace("%", ".*").Replace("_", ".") + "$";
                return Regex.IsMatch(left, pattern, RegexOptions.IgnoreCase | RegexOptions.Singleline);
            }
            if (i >= t.Count) throw new FaultException("condition: operator expected");
            string op = t[i++];
            string right = Operand(t, ref i, item);
            int c = double.TryParse(left, NumberStyles.Float, CultureInfo.InvariantCulture, out double a) && double.TryParse(right, NumberStyles.Float, CultureInfo.InvariantCulture, out double b)
                ? a.CompareTo(b)
                : DateTime.TryParse(left, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime d) && DateTime.TryParse(right, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime e)
                ? d.CompareTo(e) : string.Compare(left, right, StringComparison.OrdinalIgnoreCase);
            return op switch
            {
                "=" => c == 0, "<>" => c != 0, "<" => c < 0, ">" => c > 0, "<=" => c <= 0, ">=" => c >= 0,
                _ => throw new FaultException("condition: unknown operator " + op),
            };
        }

        static string Operand(List<string> t, ref int i, XElement item)
        {
            if (i >= t.Count) throw new FaultException("condition: value expected");
            string s = t[i++];
            if (s.StartsWith("'")) return s.Substring(1, s.Length - 2).Replace("''", "'");
            if (char.IsDigit(s[0]) || s[0] == '-') return s;
            if (Is(t, i, "("))
            {
                i++;
                var args = new List<string> { Operand(t, ref i, item) };
                while (Is(t, i, ",")) { i++; args.Add(Operand(t, ref i, item)); }
                Expect(t, ref i, ")");
                if (string.Equals(s, "UPPER", StringComparison.OrdinalIgnoreCase)) return args[0].ToUpperInvariant();
                if (string.Equals(s, "CONVERT", StringComparison.OrdinalIgnoreCase) && args.Count > 1)
                    return DateTime.Parse(args[1], CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss");
                throw new FaultException("condition: unknown function " + s);
            }
            return Value(item, s);
        }
    }
}
