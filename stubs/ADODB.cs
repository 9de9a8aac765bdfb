// Stand-in for ADO (the ADODB interop): records and fields on the stand-in Exchange store
// ("exoledb.datasource"), and connections that name their provider.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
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

        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            if (ConnectionString != "") this.ConnectionString = ConnectionString;
            if (this.ConnectionString.StartsWith(StoreItem.Prefix, StringComparison.OrdinalIgnoreCase))
            {
                if (!File.Exists(StoreItem.PathOf(this.ConnectionString)) && !System.IO.Directory.Exists(StoreItem.PathOf(this.ConnectionString)))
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

        public int BeginTrans() => 1;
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
            get => owner.Store.Get(Name);
            set => owner.Store.Set(Name, value == null || value is DBNull ? null : value is bool b ? (b ? "True" : "False") : Convert.ToString(value, CultureInfo.InvariantCulture));
        }
    }

    public class Fields : IEnumerable
    {
        internal readonly StoreItem Store;
        internal Fields(StoreItem item) { Store = item; }

        public Field this[object Index] => Index is string name ? new Field(this, name) : new Field(this, Store.Headers[Convert.ToInt32(Index)].Key);
        public int Count => Store.Headers.Count;
        public void Update() => Store.Save();
        public IEnumerator GetEnumerator() { for (int i = 0; i < Count; i++) yield return this[i]; }
    }
}
