// Stand-in for the Exchange store's event interfaces (interop.exoledb): the sink's side
// (IExStoreSyncEvents, ICreateRegistration) and the event-info object the store hands in, here made
// by the host over an item of the stand-in store.
using System;

namespace interop.exoledb
{
    public interface IExStoreEventInfo
    {
        void Abort(int lErrorCode);
    }

    public interface IExStoreDispEventInfo
    {
        object EventRecord { get; }
    }

    public interface IExStoreSyncEvents
    {
        void OnSyncSave(IExStoreEventInfo pEventInfo, string bstrURLItem, int lFlags);
        void OnSyncDelete(IExStoreEventInfo pEventInfo, string bstrURLItem, int lFlags);
    }

    public interface ICreateRegistration
    {
        int Register(IExStoreEventInfo pEventInfo, string bstrURLItem, int lFlags);
    }

    /// <summary>The store's event info for one save: the item's record, and whether a sink aborted the save.</summary>
    public class StoreEventInfo : IExStoreEventInfo, IExStoreDispEventInfo
    {
        readonly string url;
        ADODB.Record record;
        public StoreEventInfo(string url) { this.url = url; }

        public bool Aborted { get; private set; }
        public int AbortCode { get; private set; }
        public void Abort(int lErrorCode) { Aborted = true; AbortCode = lErrorCode; }

        public object EventRecord
        {
            get
            {
                if (record == null) { record = new ADODB.Record(); record.Open(url); }
                return record;
            }
        }
    }
}
