// Stand-in for the COM+ catalog (interop.comadmin), kept in $STUBS_HOME/complus: one object a line,
// "collection<TAB>parent ID<TAB>name=value<TAB>...". Starting and shutting down an application is
// written to $STUBS_HOME/complus.log.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using Stubs;

namespace interop.comadmin
{
    public enum COMAdminAuthenticationLevelOptions { COMAdminAuthenticationDefault = 0, COMAdminAuthenticationNone = 1, COMAdminAuthenticationConnect = 2, COMAdminAuthenticationCall = 3, COMAdminAuthenticationPacket = 4, COMAdminAuthenticationIntegrity = 5, COMAdminAuthenticationPrivacy = 6 }

    public class COMAdminCatalogObject
    {
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        internal string Collection, Parent;

        [IndexerName("Value")]
        public object this[string bstrPropName]
        {
            get => Values.TryGetValue(bstrPropName, out var v) ? v : null;
            set => Values[bstrPropName] = value is Enum ? Convert.ToInt32(value) : value;
        }

        public object Name => this["Name"];
        public object Key => this["ID"];
    }

    public class COMAdminCatalogCollection
    {
        readonly string name, parent;
        List<COMAdminCatalogObject> items = new List<COMAdminCatalogObject>();
        internal COMAdminCatalogCollection(string name, string parent) { this.name = name; this.parent = parent; }

        internal static List<COMAdminCatalogObject> Load()
        {
            if (!File.Exists(Home.Path("complus"))) return new List<COMAdminCatalogObject>();
            return Home.ReadRows("complus").Select(parts =>
            {
                var o = new COMAdminCatalogObject { Collection = parts[0], Parent = parts[1] };
                // Values read back from the file are all strings, unlike the COM+ catalog, whose
                // properties keep their types.
                foreach (var p in parts.Skip(2)) o.Values[p.Substring(0, p.IndexOf('='))] = p.Substring(p.IndexOf('=') + 1);
                return o;
            }).ToList();
        }

        public void Populate() => items = Load().Where(o => o.Collection == name && o.Parent == parent).ToList();
        public int Count => items.Count;
        public COMAdminCatalogObject this[int lIndex] => items[lIndex];

        public COMAdminCatalogObject Add()
        {
            var o = new COMAdminCatalogObject { Collection = name, Parent = parent };
            o["ID"] = Guid.NewGuid().ToString("B").ToUpperInvariant();
            items.Add(o);
            return o;
        }

        public void Remove(int lIndex) => items.RemoveAt(lIndex);

        public int SaveChanges()
        {
            var all = Load();
            var others = all.Where(o => !(o.Collection == name && o.Parent == parent));
            var removed = all.Where(o => o.Collection == name && o.Parent == parent && !items.Any(i => Equals(i["ID"], o["ID"]))).Select(o => (string)o["ID"]).ToList();
            var kept = others.Where(o => !removed.Contains(o.Parent)).Concat(items);
            Home.WriteRows("complus", kept.Select(o => new[] { o.Collection, o.Parent }.Concat(o.Values.Select(v => v.Key + "=" + Convert.ToString(v.Value))).ToArray()));
            // Returns the count of all items in the collection, whereas the COM+ catalog returns
            // the number of objects changed.
            return items.Count;
        }

        public COMAdminCatalogCollection GetCollection(string bstrCollName, object varObjectKey) => new COMAdminCatalogCollection(bstrCollName, Convert.ToString(varObjectKey));
    }

    public class COMAdminCatalog
    {
        public COMAdminCatalogCollection GetCollection(string bstrCollName) => new COMAdminCatalogCollection(bstrCollName, "");

        static COMAdminCatalogObject Application(string name) =>
            COMAdminCatalogCollection.Load().FirstOrDefault(o => o.Collection == "Applications" && Equals(o["Name"], name))
                ?? throw Home.Fail("The COM+ application was not found: " + name);

        /// <summary>Adds the component of that ProgID to the saved application of that name.</summary>
        public void ImportComponent(string bstrApplIdOrName, string bstrCLSIDOrProgId)
        {
            var components = GetCollection("Applications").GetCollection("Components", Application(bstrApplIdOrName)["ID"]);
            components.Populate();
            var c = components.Add();
            c["ProgID"] = bstrCLSIDOrProgId;
            components.SaveChanges();
        }

        public void ShutdownApplication(string bstrApplIdOrName) => Log("shutdown", bstrApplIdOrName);
        /// <summary>
        /// Start and shutdown only check that the application exists and append a line to
        /// complus.log, whereas the COM+ catalog starts or stops the application's process.
        /// </summary>
        public void StartApplication(string bstrApplIdOrName) => Log("start", bstrApplIdOrName);

        static void Log(string what, string name)
        {
            Application(name);
            File.AppendAllText(Home.Path("complus.log"), what + " " + name + "\n");
        }
    }

    public class COMAdminCatalogClass : COMAdminCatalog { }
}
