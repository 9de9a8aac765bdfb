// Stand-in state: where the servers' data lives ($STUBS_HOME), its files of tab-separated rows, and the Exchange store's items.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Stubs
{
    /// <summary>The folder that holds what the servers would hold.</summary>
    public static class Home
    {
        public static string Path(params string[] parts)
        {
            string home = Environment.GetEnvironmentVariable("STUBS_HOME");
            if (string.IsNullOrEmpty(home)) throw new InvalidOperationException("STUBS_HOME is not set: source stubs/env");
            return System.IO.Path.Combine(new[] { home }.Concat(parts).ToArray());
        }

        /// <summary>A stand-in's file under $STUBS_HOME that holds one row a line, its values tab-separated.</summary>
        public static List<string[]> ReadRows(string file) => File.ReadAllLines(Path(file)).Where(l => l.Trim() != "").Select(l => l.Split('\t')).ToList();
        public static void WriteRows(string file, IEnumerable<string[]> rows) => File.WriteAllLines(Path(file), rows.Select(l => string.Join("\t", l)));

        /// <summary>
        /// Every failure here is a COMException with HRESULT E_FAIL, whereas ADSI, the Exchange
        /// store and the COM+ catalog report distinct codes for such cases, such as ADSI's own code
        /// for a property missing from the cache, so a caller that tests the code sees only E_FAIL.
        /// </summary>
        public static Exception Fail(string what) => new System.Runtime.InteropServices.COMException(what, unchecked((int)0x80004005));
    }

    /// <summary>
    /// An item or folder of the store. "file://./backofficestorage/rest" is $STUBS_HOME/store/rest.
    /// An item is a file of "name: value" header lines, a blank line, then the body; a folder is a
    /// directory whose own fields sit in its FolderFile.
    /// </summary>
    public class StoreItem
    {
        public const string Prefix = "file://./backofficestorage/";
        public const string FolderFile = ".folder";
        public const string HeaderBlock = "x007d001E";

        public readonly string Url;
        public readonly List<KeyValuePair<string, string>> Headers = new List<KeyValuePair<string, string>>();
        public string Body = "";

        public StoreItem(string url) { Url = url.TrimEnd('/'); }

        public static string PathOf(string url)
        {
            if (!url.StartsWith(Prefix, StringComparison.OrdinalIgnoreCase)) throw Home.Fail("Not a store URL: " + url);
            return Home.Path("store", Uri.UnescapeDataString(url.Substring(Prefix.Length)).TrimEnd('/'));
        }

        public string FilePath => PathOf(Url);
        public bool IsFolder => Directory.Exists(FilePath);
        public bool Exists => IsFolder || File.Exists(FilePath);
        public string ParentUrl => Url.Substring(0, Url.LastIndexOf('/'));
        string DataFile => IsFolder ? System.IO.Path.Combine(FilePath, FolderFile) : FilePath;

        /// <summary>The header name of a field: the last part after the final ':' or '/'.</summary>
        public static string HeaderName(string field)
        {
            int i = Math.Max(field.LastIndexOf(':'), field.LastIndexOf('/'));
            return field.Substring(i + 1);
        }

        public static StoreItem Open(string url, bool mustExist)
        {
            var item = new StoreItem(url);
            item.RequireFolder();
            if (item.Exists) item.Load();
            else if (mustExist) throw Home.Fail("Object or data matching the name could not be found: " + url);
            return item;
        }

        public void Load()
        {
            Headers.Clear();
            Body = "";
            if (!File.Exists(DataFile)) return;
            Parse(File.ReadAllText(DataFile));
        }

        public void Parse(string text)
        {
            Headers.Clear();
            int end = text.IndexOf("\n\n", StringComparison.Ordinal), crlf = text.IndexOf("\r\n\r\n", StringComparison.Ordinal);
            int cut = end < 0 ? crlf : (crlf < 0 ? end : Math.Min(end, crlf));
            string head = cut < 0 ? text : text.Substring(0, cut);
            Body = cut < 0 ? "" : text.Substring(cut + (cut == crlf ? 4 : 2));
            ParseHeaders(head);
        }

        void ParseHeaders(string head)
        {
            foreach (string raw in head.Replace("\r\n", "\n").Split('\n'))
            {
                if (raw.Length == 0) continue;
                if ((raw[0] == ' ' || raw[0] == '\t') && Headers.Count > 0)
                {
                    var last = Headers[Headers.Count - 1];
                    Headers[Headers.Count - 1] = new KeyValuePair<string, string>(last.Key, last.Value + "\r\n" + raw);
                    continue;
                }
                int colon = raw.IndexOf(':');
                if (colon <= 0) continue;
                Headers.Add(new KeyValuePair<string, string>(raw.Substring(0, colon), raw.Substring(colon + 1).TrimStart()));
            }
        }

        public string HeaderText => string.Join("", Headers.Select(h => h.Key + ": " + h.Value + "\r\n"));

        public string Get(string field)
        {
            string name = HeaderName(field);
            if (name.Equals(HeaderBlock, StringComparison.OrdinalIgnoreCase)) return HeaderText + "\r\n";
            foreach (var h in Headers)
                if (h.Key.Equals(name, StringComparison.OrdinalIgnoreCase)) return h.Value;
            // A message without these lines: its content class, and the time the store took it in.
            if (name.Equals("contentclass", StringComparison.OrdinalIgnoreCase) && !IsFolder) return "urn:content-classes:message";
            if (field.Equals("urn:schemas:mailheader:date", StringComparison.OrdinalIgnoreCase) && File.Exists(FilePath)) return File.GetLastWriteTimeUtc(FilePath).ToString("r");
            return null;
        }

        public void Set(string field, string value)
        {
            string name = HeaderName(field);
            if (name.Equals(HeaderBlock, StringComparison.OrdinalIgnoreCase)) { Headers.Clear(); ParseHeaders(value ?? ""); return; }
            int i = Headers.FindIndex(h => h.Key.Equals(name, StringComparison.OrdinalIgnoreCase));
            if (value == null) { if (i >= 0) Headers.RemoveAt(i); return; }
            if (i >= 0) Headers[i] = new KeyValuePair<string, string>(Headers[i].Key, value);
            else Headers.Add(new KeyValuePair<string, string>(name, value));
        }

        public string Text => HeaderText + "\r\n" + Body;

        /// <summary>Fails, as the server does, where the item's folder does not exist.</summary>
        void RequireFolder()
        {
            if (!Directory.Exists(System.IO.Path.GetDirectoryName(FilePath))) throw Home.Fail("The folder does not exist: " + Url);
        }

        public void Save()
        {
            RequireFolder();
            File.WriteAllText(DataFile, Text);
        }

        public void CreateFolder()
        {
            RequireFolder();
            Directory.CreateDirectory(FilePath);
        }

        public void Delete()
        {
            if (IsFolder) Directory.Delete(FilePath, true);
            else if (File.Exists(FilePath)) File.Delete(FilePath);
            else throw Home.Fail("Object or data matching the name could not be found: " + Url);
        }
    }
}
