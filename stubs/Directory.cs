// Stand-in for Active Directory: the entries of $STUBS_HOME/directory.ldif (LDIF: "dn: ..." then
// "attribute: value" lines, "attribute:: base64" for binary values, a blank line between entries).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Stubs
{
    public class DirectoryEntry
    {
        public string Dn;
        public readonly List<KeyValuePair<string, object>> Values = new List<KeyValuePair<string, object>>();

        public object[] All(string name) =>
            Values.Where(v => v.Key.Equals(name, StringComparison.OrdinalIgnoreCase)).Select(v => v.Value).ToArray();

        public object Get(string name)
        {
            if (name.Equals("distinguishedName", StringComparison.OrdinalIgnoreCase)) return Dn;
            var all = All(name);
            if (all.Length == 0) throw Home.Fail("The directory property cannot be found in the cache: " + name);
            return all.Length == 1 ? all[0] : all;
        }

        public void Put(string name, object value)
        {
            Values.RemoveAll(v => v.Key.Equals(name, StringComparison.OrdinalIgnoreCase));
            foreach (var one in value is object[] many ? many : new[] { value })
                Values.Add(new KeyValuePair<string, object>(name, one));
        }

        public string Parent => Dn.Substring(Dn.IndexOf(',') + 1);
        public string Rdn => Dn.Substring(0, Dn.IndexOf(','));
    }

    public static class ActiveDirectory
    {
        static string FilePath => Home.Path("directory.ldif");

        public static List<DirectoryEntry> Load()
        {
            var entries = new List<DirectoryEntry>();
            DirectoryEntry current = null;
            foreach (string line in File.ReadAllLines(FilePath))
            {
                if (line.Trim().Length == 0 || line.StartsWith("#")) { current = null; continue; }
                int colon = line.IndexOf(':');
                string name = line.Substring(0, colon);
                bool binary = line.Length > colon + 1 && line[colon + 1] == ':';
                string text = line.Substring(colon + (binary ? 2 : 1)).Trim();
                if (name.Equals("dn", StringComparison.OrdinalIgnoreCase)) { current = new DirectoryEntry { Dn = text }; entries.Add(current); continue; }
                current.Values.Add(new KeyValuePair<string, object>(name, binary ? (object)Convert.FromBase64String(text) : text));
            }
            return entries;
        }

        public static void Save(List<DirectoryEntry> entries)
        {
            var sb = new StringBuilder();
            foreach (var e in entries)
            {
                sb.Append("dn: ").Append(e.Dn).Append('\n');
                foreach (var v in e.Values)
                    sb.Append(v.Key).Append(v.Value is byte[] b ? ":: " + Convert.ToBase64String(b) : ": " + Convert.ToString(v.Value, System.Globalization.CultureInfo.InvariantCulture)).Append('\n');
                sb.Append('\n');
            }
            File.WriteAllText(FilePath, sb.ToString());
        }

        public static string DomainDn => Load().First(e => e.All("objectClass").Contains("domainDNS")).Dn;

        public static string DnsName(string dn) =>
            string.Join(".", dn.Split(',').Where(p => p.Trim().StartsWith("DC=", StringComparison.OrdinalIgnoreCase)).Select(p => p.Trim().Substring(3)));

        /// <summary>The entry an LDAP path names: LDAP://[server/]DN or LDAP://&lt;GUID=hex&gt;.</summary>
        public static DirectoryEntry Find(string path)
        {
            string rest = path.Substring(path.IndexOf("://", StringComparison.Ordinal) + 3);
            int slash = rest.IndexOf('/');
            // The server named before the DN is dropped, and every path reads the same local file,
            // whereas ADSI binds to that server.
            if (slash >= 0 && !rest.Substring(0, slash).Contains("=")) rest = rest.Substring(slash + 1);
            var entries = Load();
            DirectoryEntry found;
            if (rest.StartsWith("<GUID=", StringComparison.OrdinalIgnoreCase))
            {
                string hex = rest.Substring(6).TrimEnd('>').Replace("-", "").Trim('{', '}');
                found = entries.FirstOrDefault(e => e.All("objectGUID").OfType<byte[]>().Any(g => BitConverter.ToString(g).Replace("-", "").Equals(hex, StringComparison.OrdinalIgnoreCase)
                    || new Guid(g).ToString("N").Equals(hex, StringComparison.OrdinalIgnoreCase)));
            }
            else
                found = entries.FirstOrDefault(e => SameDn(e.Dn, rest));
            if (found == null) throw Home.Fail("There is no such object on the server: " + path);
            return found;
        }

        public static bool SameDn(string a, string b) =>
            string.Equals(string.Join(",", a.Split(',').Select(p => p.Trim())), string.Join(",", b.Split(',').Select(p => p.Trim())), StringComparison.OrdinalIgnoreCase);

        public static IEnumerable<DirectoryEntry> Children(string dn) => Load().Where(e => e.Dn.Contains(",") && SameDn(e.Parent, dn));
    }
}
