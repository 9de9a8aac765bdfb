// Stand-in for ADO (the ADODB interop): records and fields on the stand-in Exchange store
// ("exoledb.datasource"), and connections that name their provider.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Stubs;

namespace ADODB
{
    public enum ConnectModeEnum { adModeUnknown = 0, adModeRead = 1, adModeWrite = 2, adModeReadWrite = 3, adModeShareDenyRead = 4, adModeShareDenyWrite = 8, adModeShareExclusive = 12, adModeShareDenyNone = 16, adModeRecursive = 0x400000 }
    public enum RecordCreateOptionsEnum { adFailIfNotExists = -1, adCreateNonCollection = 0, adCreateCollection = 0x2000, adOpenIfExists = 0x2000000, adCreateOverwrite = 0x4000000, adCreateStructDoc = unchecked((int)0x80000000) }
    public enum RecordOpenOptionsEnum { adOpenRecordUnspecified = -1, adOpenSource = 0x800000, adOpenOutput = 0x800000, adOpenAsync = 0x1000, adDelayFetchStream = 0x4000, adDelayFetchFields = 0x8000, adOpenExecuteCommand = 0x10000 }
    public enum MoveRecordOptionsEnum { adMoveUnspecified = -1, adMoveOverWrite = 1, adMoveDontUpdateLinks = 2, adMoveAllowEmulation = 4 }
    public enum CursorLocationEnum { adUseNone = 1, adUseServer = 2, adUseClient = 3, adUseClientBatch = 3 }

    public class Connection
    {
        public string Provider { get; set; } = "";
        public string ConnectionString { get; set; } = "";
        public CursorLocationEnum CursorLocation { get; set; } = CursorLocationEnum.adUseServer;
        public int State { get; private set; }

        /// <summary>
        /// UserID, Password and Options are ignored here, and Open on an open connection simply
        /// opens it again, where ADO raises an error.
        /// </summary>
        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            if (ConnectionString != "") this.ConnectionString = ConnectionString;
            if (this.ConnectionString.StartsWith(StoreItem.Prefix, StringComparison.OrdinalIgnoreCase))
            {
                if (!new StoreItem(this.ConnectionString).Exists)
                    throw Home.Fail("The store path does not exist: " + this.ConnectionString);
                if (Provider == "") Provider = "exoledb.datasource";
            }
            State = 1;
        }

        public void Close()
        {
            if (State == 0) throw Home.Fail("Operation is not allowed when the object is closed.");
            State = 0;
        }

        /// <summary>
        /// Always returns 1, where ADO returns the transaction nesting level, so a nested call also
        /// gets 1.
        /// </summary>
        public int BeginTrans() => 1;
        /// <summary>
        /// Empty body: nothing is committed or checked, where ADO commits the pending transaction.
        /// </summary>
        public void CommitTrans() { }
    }

    public interface _Record
    {
        Fields Fields { get; }
        object Source { get; }
        string ParentURL { get; }
        void Close();
        void DeleteRecord(string Source = "", bool Async = false);
    }

    public class Record : _Record
    {
        internal StoreItem Item;
        Fields fields;

        /// <summary>
        /// Mode, Options, UserName and Password are ignored here.
        /// </summary>
        public void Open(object Source, object ActiveConnection = null, ConnectModeEnum Mode = ConnectModeEnum.adModeUnknown,
            RecordCreateOptionsEnum CreateOptions = RecordCreateOptionsEnum.adFailIfNotExists,
            RecordOpenOptionsEnum Options = RecordOpenOptionsEnum.adOpenRecordUnspecified, string UserName = "", string Password = "")
        {
            string url = Convert.ToString(Source);
            if (!url.Contains("://") && ActiveConnection is Connection c) url = c.ConnectionString.TrimEnd('/') + "/" + url;
            var create = (int)CreateOptions;
            bool mustExist = CreateOptions == RecordCreateOptionsEnum.adFailIfNotExists;
            Item = StoreItem.Open(url, mustExist);
            if (!mustExist)
            {
                bool collection = (create & (int)RecordCreateOptionsEnum.adCreateCollection) != 0;
                bool openIfExists = (create & (int)RecordCreateOptionsEnum.adOpenIfExists) != 0;
                bool overwrite = (create & (int)RecordCreateOptionsEnum.adCreateOverwrite) != 0;
                if (Item.Exists && !openIfExists && !overwrite) throw Home.Fail("The item already exists: " + url);
                if (Item.Exists && overwrite) { Item.Delete(); Item = new StoreItem(url); }
                if (!Item.Exists)
                {
                    if (collection) Item.CreateFolder();
                    else Item.Save();
                }
            }
            fields = new Fields(Item);
        }

        public Fields Fields => fields ?? throw Home.Fail("Operation is not allowed when the object is closed.");
        public object Source => Item?.Url;
        public string ParentURL => Item.ParentUrl;
        public void Close() { Item = null; fields = null; }

        /// <summary>Moves the item (this record's when Source is empty) into Destination's folder, which must exist.</summary>
        public string MoveRecord(string Source = "", string Destination = "", string UserName = "", string Password = "",
            MoveRecordOptionsEnum Options = MoveRecordOptionsEnum.adMoveUnspecified, bool Async = false)
        {
            var from = Source == "" ? Item : StoreItem.Open(Source, true);
            var to = StoreItem.Open(Destination, false);
            // Fails even with adMoveOverWrite, which ADO honours by replacing the destination;
            // UserName, Password and Async are ignored.
            if (to.Exists) throw Home.Fail("The item already exists: " + Destination);
            if (from.IsFolder) System.IO.Directory.Move(from.FilePath, to.FilePath); else File.Move(from.FilePath, to.FilePath);
            if (Source == "") Open(Destination);
            return Destination;
        }

        public void DeleteRecord(string Source = "", bool Async = false)
        {
            if (Source == "") { Item.Delete(); Close(); }
            else StoreItem.Open(Source, true).Delete();
        }
    }

    public class Field
    {
        readonly Fields owner;
        public string Name { get; }
        internal Field(Fields owner, string name) { this.owner = owner; Name = name; }

        public object Value
        {
            get => owner.Row != null ? owner.Row.First(c => c.Key == Name).Value : owner.Store.Get(Name);
            // Values are kept as invariant-culture text, booleans as "True" or "False" and null or
            // DBNull as null, where ADO keeps the field's own type.
            set => owner.Store.Set(Name, value == null || value is DBNull ? null : value is bool b ? (b ? "True" : "False") : Convert.ToString(value, CultureInfo.InvariantCulture));
        }
    }

    /// <summary>The fields of a store item, or of one row of a recordset.</summary>
    public class Fields : IEnumerable
    {
        internal readonly StoreItem Store;
        internal readonly List<KeyValuePair<string, object>> Row;
        internal Fields(StoreItem item) { Store = item; }
        internal Fields(List<KeyValuePair<string, object>> row) { Row = row; }

        /// <summary>
        /// A name that is not in the collection still gives a Field here, where ADO fails on the
        /// lookup.
        /// </summary>
        public Field this[object Index] => Index is string name ? new Field(this, name) : new Field(this, Row != null ? Row[Convert.ToInt32(Index)].Key : Store.Headers[Convert.ToInt32(Index)].Key);
        public int Count => Row?.Count ?? Store.Headers.Count;
        public void Update() => Store.Save();
        public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return this[i]; }
    }

    public class Command
    {
        public object ActiveConnection { get; set; }
        public string CommandText { get; set; } = "";

        /// <summary>
        /// Over "ADsDSOObject": "&lt;LDAP://base&gt;;(filter);attributes;subtree|onelevel|base" searched in
        /// the directory; the adspath column is the entry's path under the base's scheme.
        /// </summary>
        public Recordset Execute()
        {
            // ActiveConnection is never read: every command text is parsed as an LDAP directory
            // query, whatever provider the connection names.
            var parts = CommandText.Split(';');
            string url = parts[0].Trim().TrimStart('<').TrimEnd('>');
            string scheme = url.Substring(0, url.IndexOf("://", StringComparison.Ordinal) + 3);
            string baseDn = url.Substring(scheme.Length);
            var filter = LdapFilter.Parse(parts[1].Trim());
            string scope = parts.Length > 3 ? parts[3].Trim().ToLowerInvariant() : "subtree";
            var rows = new List<List<KeyValuePair<string, object>>>();
            foreach (var e in ActiveDirectory.Load())
            {
                bool inScope = scope == "base" ? ActiveDirectory.SameDn(e.Dn, baseDn)
                    : scope == "onelevel" ? e.Dn.Contains(",") && ActiveDirectory.SameDn(e.Parent, baseDn)
                    : ActiveDirectory.SameDn(e.Dn, baseDn) || e.Dn.EndsWith("," + baseDn, StringComparison.OrdinalIgnoreCase);
                if (!inScope || !filter(e)) continue;
                rows.Add(parts[2].Split(',').Select(a => a.Trim()).Select(a => new KeyValuePair<string, object>(a,
                    a.Equals("adspath", StringComparison.OrdinalIgnoreCase) ? scheme + e.Dn : e.All(a).FirstOrDefault())).ToList());
            }
            return new Recordset(rows);
        }
    }

    public class Recordset
    {
        List<List<KeyValuePair<string, object>>> rows = new List<List<KeyValuePair<string, object>>>();
        int position;
        public Recordset() { }
        internal Recordset(List<List<KeyValuePair<string, object>>> rows) { this.rows = rows; }

        /// <summary>
        /// Not anchored at the end, so a WHERE or ORDER BY after the scope clause is accepted but
        /// not applied.
        /// </summary>
        static readonly Regex Query = new Regex(@"^\s*select\s+(?<cols>.+?)\s+from\s+scope\s*\(\s*'\s*(?<depth>shallow|deep)\s+traversal\s+of\s+""(?<url>[^""]+)""\s*'\s*\)", RegexOptions.IgnoreCase | RegexOptions.Singleline);

        /// <summary>A store query: SELECT "field", ... FROM scope('shallow traversal of "folder url"'), a row an item.</summary>
        public void Open(object Source = null, object ActiveConnection = null, int CursorType = -1, int LockType = -1, int Options = -1)
        {
            // Only Source is read; ActiveConnection, CursorType, LockType and Options are ignored.
            var m = Query.Match(Convert.ToString(Source));
            if (!m.Success) throw Home.Fail("The query is not understood: " + Source);
            var cols = m.Groups["cols"].Value.Split(',').Select(c => c.Trim().Trim('"')).ToList();
            string folder = m.Groups["url"].Value.TrimEnd('/');
            string dir = StoreItem.PathOf(folder);
            if (!System.IO.Directory.Exists(dir)) throw Home.Fail("The folder does not exist: " + folder);
            var search = m.Groups["depth"].Value.ToLowerInvariant() == "deep" ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;
            rows = System.IO.Directory.GetFiles(dir, "*", search).Where(f => Path.GetFileName(f) != StoreItem.FolderFile).OrderBy(f => f, StringComparer.Ordinal).Select(f =>
            {
                var item = StoreItem.Open(folder + f.Substring(dir.Length).Replace(Path.DirectorySeparatorChar, '/'), true);
                return cols.Select(c => new KeyValuePair<string, object>(c, c.Equals("DAV:href", StringComparison.OrdinalIgnoreCase) ? item.Url : item.Get(c))).ToList();
            }).ToList();
            position = 0;
        }

        /// <summary>
        /// Always the row count, where ADO gives -1 when the cursor cannot report it, as with a
        /// forward-only cursor.
        /// </summary>
        public int RecordCount => rows.Count;
        public bool EOF => position >= rows.Count;
        public void MoveNext() => position++;
        public Fields Fields => EOF ? throw Home.Fail("Either BOF or EOF is True, or the current record has been deleted.") : new Fields(rows[position]);
        /// <summary>
        /// Empty body: the rows stay readable after Close, where ADO fails any read on a closed
        /// recordset.
        /// </summary>
        public void Close() { }
    }

    /// <summary>An LDAP search filter: and, or, not, equality, presence and * wildcards, \xx escapes.</summary>
    static class LdapFilter
    {
        public static Func<DirectoryEntry, bool> Parse(string text)
        {
            int i = 0;
            return One(text, ref i);
        }

        static Func<DirectoryEntry, bool> One(string t, ref int i)
        {
            if (t[i] != '(') throw Home.Fail("Bad search filter: " + t);
            i++;
            Func<DirectoryEntry, bool> result;
            char op = t[i];
            if (op == '&' || op == '|' || op == '!')
            {
                i++;
                var subs = new List<Func<DirectoryEntry, bool>>();
                while (t[i] == '(') subs.Add(One(t, ref i));
                if (op == '&') result = e => subs.All(s => s(e));
                else if (op == '|') result = e => subs.Any(s => s(e));
                else result = e => !subs[0](e);
            }
            else
            {
                int end = t.IndexOf(')', i);
                string item = t.Substring(i, end - i);
                i = end;
                int eq = item.IndexOf('=');
                string attr = item.Substring(0, eq), value = item.Substring(eq + 1);
                if (value == "*") result = e => e.All(attr).Length > 0;
                else
                {
                    var pattern = new Regex("^" + string.Join(".*", value.Split('*').Select(p => Regex.Escape(Unescape(p)))) + "$", RegexOptions.IgnoreCase);
                    bool category = attr.Equals("objectCategory", StringComparison.OrdinalIgnoreCase);
                    result = e => e.All(attr).Select(v => Convert.ToString(v)).Any(v => pattern.IsMatch(v) || (category && pattern.IsMatch(v.Split(',')[0].Substring(3))));
                }
            }
            i++;
            return result;
        }

        static string Unescape(string v) => Regex.Replace(v, @"\\([0-9a-fA-F]{2})", m => ((char)Convert.ToInt32(m.Groups[1].Value, 16)).ToString());
    }
}
