// Stand-in for the IIS metabase as ADSI reaches it (GetObject("IIS://localhost/...")), kept in
// $STUBS_HOME/metabase: one key a line, "path<TAB>key type<TAB>name=value<TAB>...", the path as it
// follows "IIS://localhost/" (W3SVC/1/Root/spamkiller is site 1's spamkiller virtual directory).
using System;
using System.Collections.Generic;
using System.Linq;

namespace Stubs
{
    public class MetabaseKey
    {
        const string Prefix = "IIS://localhost/";
        readonly string path, keyType;
        readonly Dictionary<string, string> values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        MetabaseKey(string path, string keyType) { this.path = path; this.keyType = keyType; }

        static List<string[]> Load() => Home.ReadRows("metabase");
        static string[] Line(List<string[]> all, string path) => all.FirstOrDefault(l => l[0].Equals(path, StringComparison.OrdinalIgnoreCase));

        public static MetabaseKey Open(string url)
        {
            if (!url.StartsWith(Prefix, StringComparison.OrdinalIgnoreCase)) throw Home.Fail("The path was not found: " + url);
            var line = Line(Load(), url.Substring(Prefix.Length).Trim('/')) ?? throw Home.Fail("The path was not found: " + url);
            var key = new MetabaseKey(line[0], line[1]);
            foreach (var p in line.Skip(2)) key.values[p.Substring(0, p.IndexOf('='))] = p.Substring(p.IndexOf('=') + 1);
            return key;
        }

        /// <summary>A new key of that type below this one; fails where the key already exists.</summary>
        public object Create(string bstrClassName, string bstrRelativeName)
        {
            var all = Load();
            var key = new MetabaseKey(path + "/" + bstrRelativeName, bstrClassName);
            if (Line(all, key.path) != null) throw Home.Fail("Cannot create a file when that file already exists: " + key.path);
            // This stub stores the new key at once, while ADSI writes a created key only when
            // SetInfo is called on it.
            all.Add(new[] { key.path, bstrClassName });
            Store(all);
            return key;
        }

        /// <summary>
        /// A flag that is not set on this key's own line reads false here, while the IIS metabase
        /// inherits it from a parent key.
        /// </summary>
        bool Flag(string name) => values.TryGetValue(name, out var v) && bool.Parse(v);
        public bool AuthAnonymous { get => Flag("AuthAnonymous"); set => values["AuthAnonymous"] = value.ToString(); }
        public bool AuthBasic { get => Flag("AuthBasic"); set => values["AuthBasic"] = value.ToString(); }
        public bool AuthNTLM { get => Flag("AuthNTLM"); set => values["AuthNTLM"] = value.ToString(); }

        public void SetInfo()
        {
            var all = Load();
            all.RemoveAll(l => l[0].Equals(path, StringComparison.OrdinalIgnoreCase));
            all.Add(new[] { path, keyType }.Concat(values.Select(v => v.Key + "=" + v.Value)).ToArray());
            Store(all);
        }

        static void Store(List<string[]> all) => Home.WriteRows("metabase", all);
    }
}
