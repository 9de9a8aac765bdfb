// Stand-in for the Server Extension Objects library (interop.seolib): the SMTP event source's
// bindings, kept in $STUBS_HOME/smtpbindings (one binding a line: ID, display name, enabled, tab-separated).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Stubs;

namespace interop.seolib
{
    public class CEventUtil
    {
        /// <summary>The GUID of the index'th instance: the index added to the GUID's first group.</summary>
        public string GetIndexedGUID(string strGuid, int lValue)
        {
            var g = new Guid(strGuid).ToByteArray();
            BitConverter.GetBytes(BitConverter.ToUInt32(g, 0) + (uint)lValue).CopyTo(g, 0);
            return new Guid(g).ToString("B");
        }
    }

    public interface IEventBinding
    {
        string ID { get; }
        string DisplayName { get; }
        bool Enabled { get; set; }
        void Save();
    }

    public interface IEventBindings : IEnumerable
    {
        int Count { get; }
        IEventBinding Item(object Index);
        void Remove(object Index);
    }

    public interface IEventSource { CEventBindingManager GetBindingManager(); }
    public interface IEventSources { IEventSource Item(object Index); }
    public interface IEventSourceType { IEventSources Sources { get; } }
    public interface IEventSourceTypes { IEventSourceType Item(object Index); }

    /// <summary>The one source type here: SMTP, with the first virtual server's source.</summary>
    public class CEventManager : IEventSourceTypes, IEventSourceType, IEventSources, IEventSource
    {
        const string SmtpSourceType = "{fb65c4dc-e468-11d1-aa67-00c04fa345f6}";
        const string SmtpSource = "{1b3c0666-e470-11d1-aa67-00c04fa345f6}";

        public IEventSourceTypes SourceTypes => this;
        IEventSourceType IEventSourceTypes.Item(object Index)
        {
            if (Equals(Index, 1) || SmtpSourceType.Equals(Convert.ToString(Index), StringComparison.OrdinalIgnoreCase)) return this;
            throw Home.Fail("No such event source type: " + Index);
        }
        public IEventSources Sources => this;
        IEventSource IEventSources.Item(object Index)
        {
            if (new CEventUtil().GetIndexedGUID(SmtpSource, 1).Equals(Convert.ToString(Index), StringComparison.OrdinalIgnoreCase)) return this;
            throw Home.Fail("No such event source: " + Index);
        }
        public CEventBindingManager GetBindingManager() => new CEventBindingManager();
    }

    public class CEventBindingManager
    {
        const string OnArrival = "{FF3CAA23-00B9-11d2-9DFB-00C04FA322BA}";
        /// <summary>
        /// Any event type but OnArrival gets an empty collection here, while the real binding
        /// manager lists the bindings registered for that type.
        /// </summary>
        public IEventBindings Bindings(string strEventType) => new SmtpBindings(OnArrival.Equals(strEventType, StringComparison.OrdinalIgnoreCase));
    }

    class SmtpBinding : IEventBinding
    {
        internal string[] Line;
        public string ID => Line[0];
        public string DisplayName => Line[1];
        public bool Enabled { get => bool.Parse(Line[2]); set => Line[2] = value.ToString(); }
        public void Save()
        {
            var all = SmtpBindings.Load();
            all.RemoveAll(l => l[0] == ID);
            all.Add(Line);
            SmtpBindings.Store(all);
        }
    }

    class SmtpBindings : IEventBindings
    {
        readonly bool onArrival;
        internal SmtpBindings(bool onArrival) { this.onArrival = onArrival; }

        internal static List<string[]> Load() => Home.ReadRows("smtpbindings");
        internal static void Store(List<string[]> all) => Home.WriteRows("smtpbindings", all);

        List<SmtpBinding> All => onArrival ? Load().Select(l => new SmtpBinding { Line = l }).ToList() : new List<SmtpBinding>();
        public int Count => All.Count;
        public IEnumerator GetEnumerator() => All.GetEnumerator();
        public IEventBinding Item(object Index) => Index is string id ? All.First(b => b.ID == id) : All[Convert.ToInt32(Index)];

        public void Remove(object Index)
        {
            var all = Load();
            if (!onArrival || all.RemoveAll(l => l[0] == Convert.ToString(Index)) == 0) throw Home.Fail("No binding with the ID " + Index);
            Store(all);
        }
    }
}
