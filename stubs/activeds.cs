// Stand-in for Active Directory Service Interfaces (interop.activeds) on the stand-in directory, and
// for GetObject with an ADSI path (LDAP:, WinNT:, IIS://). A security descriptor is kept in the
// directory as its ACEs, each "(type;flags;mask;object flags;trustee)".
using System;
using System.Collections;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using System.Text.RegularExpressions;
using Stubs;

namespace interop.activeds
{
    public class ADSystemInfo
    {
        public string DomainDNSName => ActiveDirectory.DnsName(ActiveDirectory.DomainDn);
    }

    public interface IADs
    {
        string Name { get; }
        string ADsPath { get; }
        object Get(string bstrName);
        void Put(string bstrName, object vProp);
        void GetInfo();
        void SetInfo();
    }

    public interface IADsOpenDSObject
    {
        object OpenDSObject(string lpszDNName, string lpszUserName, string lpszPassword, int lnReserved);
    }

    /// <summary>
    /// Only the DACL is modelled here, whereas ADSI's IADsSecurityDescriptor also has Owner, Group,
    /// Control, Revision and SystemAcl, and the ACEs come from and go back to text rather than a
    /// binary descriptor.
    /// </summary>
    public interface IADsSecurityDescriptor { object DiscretionaryAcl { get; set; } }

    public interface IADsAccessControlList : IEnumerable
    {
        int AceCount { get; }
        void AddAce(object pAccessControlEntry);
    }

    public enum ADS_ACETYPE_ENUM { ADS_ACETYPE_ACCESS_ALLOWED = 0, ADS_ACETYPE_ACCESS_DENIED = 1 }
    public enum ADS_GROUP_TYPE_ENUM { ADS_GROUP_TYPE_GLOBAL_GROUP = 2, ADS_GROUP_TYPE_DOMAIN_LOCAL_GROUP = 4, ADS_GROUP_TYPE_UNIVERSAL_GROUP = 8, ADS_GROUP_TYPE_SECURITY_ENABLED = unchecked((int)0x80000000) }

    public class AccessControlEntry
    {
        public int AccessMask { get; set; }
        public int AceType { get; set; }
        public int AceFlags { get; set; }
        public int Flags { get; set; }
        public string Trustee { get; set; }
        public override string ToString() => "(" + AceType + ";" + AceFlags + ";" + AccessMask + ";" + Flags + ";" + Trustee + ")";
    }

    public class AccessControlList : IADsAccessControlList
    {
        internal readonly List<AccessControlEntry> Aces = new List<AccessControlEntry>();
        public int AceCount => Aces.Count;
        public void AddAce(object pAccessControlEntry) => Aces.Add((AccessControlEntry)pAccessControlEntry);
        public IEnumerator GetEnumerator() => Aces.GetEnumerator();
    }

    /// <summary>ntSecurityDescriptor: the value the directory holds turns into this object and back.</summary>
    public class SecurityDescriptor : IADsSecurityDescriptor
    {
        public object DiscretionaryAcl { get; set; } = new AccessControlList();

        public static SecurityDescriptor Parse(string text)
        {
            var sd = new SecurityDescriptor();
            foreach (Match m in Regex.Matches(text ?? "", @"\(([^;]*);([^;]*);([^;]*);([^;]*);([^)]*)\)"))
                ((AccessControlList)sd.DiscretionaryAcl).AddAce(new AccessControlEntry
                {
                    AceType = int.Parse(m.Groups[1].Value), AceFlags = int.Parse(m.Groups[2].Value), AccessMask = int.Parse(m.Groups[3].Value),
                    Flags = int.Parse(m.Groups[4].Value), Trustee = m.Groups[5].Value
                });
            return sd;
        }

        public override string ToString() => string.Concat(((AccessControlList)DiscretionaryAcl).Aces);
    }
}

namespace Stubs
{
    /// <summary>
    /// A directory entry as ADSI hands it out: Get and Put (and late-bound attributes) work on a copy
    /// that SetInfo writes back. As a container it creates, finds and renames the entries below it.
    /// </summary>
    public partial class DirectoryObject : DynamicObject, interop.activeds.IADs
    {
        protected DirectoryEntry Entry;
        bool created;
        public DirectoryObject(DirectoryEntry entry) { Entry = entry; }

        public string Name => Entry.Rdn;
        public string ADsPath => "LDAP://" + Entry.Dn;

        public object Get(string bstrName)
        {
            if (!bstrName.Equals("ntSecurityDescriptor", StringComparison.OrdinalIgnoreCase)) return Entry.Get(bstrName);
            var value = Entry.Get(bstrName);
            return value as interop.activeds.SecurityDescriptor ?? interop.activeds.SecurityDescriptor.Parse((string)value);
        }

        public void Put(string bstrName, object vProp) => Entry.Put(bstrName, vProp is Enum ? Convert.ToInt32(vProp) : vProp);
        public void GetInfo() => Entry = ActiveDirectory.Find(ADsPath);

        public void SetInfo()
        {
            var all = ActiveDirectory.Load();
            int i = all.FindIndex(e => ActiveDirectory.SameDn(e.Dn, Entry.Dn));
            if (i >= 0 && created) throw Home.Fail("The object already exists: " + Entry.Dn);
            if (i >= 0) all[i] = Entry; else all.Add(Entry);
            ActiveDirectory.Save(all);
            created = false;
        }

        public override bool TryGetMember(GetMemberBinder binder, out object result) { result = Get(binder.Name); return true; }
        public override bool TrySetMember(SetMemberBinder binder, object value) { Put(binder.Name, value); return true; }

        /// <summary>A new entry below this one, written by its SetInfo.</summary>
        public object Create(string bstrClassName, string bstrRelativeName)
        {
            var entry = new DirectoryEntry { Dn = bstrRelativeName + "," + Entry.Dn };
            entry.Put("objectClass", new object[] { "top", bstrClassName });
            entry.Put("cn", bstrRelativeName.Substring(bstrRelativeName.IndexOf('=') + 1));
            return new DirectoryObject(entry) { created = true };
        }

        public object GetObject(string ClassName, string RelativeName)
        {
            var entry = ActiveDirectory.Find("LDAP://" + RelativeName + "," + Entry.Dn);
            if (!entry.All("objectClass").OfType<string>().Contains(ClassName, StringComparer.OrdinalIgnoreCase)) throw Home.Fail("There is no such object on the server: " + RelativeName);
            return new DirectoryObject(entry);
        }

        /// <summary>Moves or renames the entry at that path (and what lies below it) into this container.</summary>
        public object MoveHere(string SourceName, string NewName)
        {
            // ADSI takes a null NewName as keeping the entry's own name, but this stub uses
            // NewName to build the new DN and cn, so it does not keep the name that way.
            string from = ActiveDirectory.Find(SourceName).Dn, to = NewName + "," + Entry.Dn;
            var all = ActiveDirectory.Load();
            if (all.Any(e => ActiveDirectory.SameDn(e.Dn, to))) throw Home.Fail("The object already exists: " + to);
            foreach (var e in all.Where(e => ActiveDirectory.SameDn(e.Dn, from) || e.Dn.EndsWith("," + from, StringComparison.OrdinalIgnoreCase)))
            {
                if (ActiveDirectory.SameDn(e.Dn, from)) e.Put("cn", NewName.Substring(NewName.IndexOf('=') + 1));
                e.Dn = e.Dn.Substring(0, e.Dn.Length - from.Length) + to;
            }
            ActiveDirectory.Save(all);
            return new DirectoryObject(ActiveDirectory.Find("LDAP://" + to));
        }
    }

    /// <summary>
    /// The "LDAP:" and "WinNT:" namespaces. OpenDSObject with a user name checks the password the
    /// directory holds for that account; a WinNT path names the domain by its NetBIOS name.
    /// </summary>
    public class DirectoryNamespace : interop.activeds.IADsOpenDSObject
    {
        readonly string scheme;
        public DirectoryNamespace(string scheme) { this.scheme = scheme; }

        /// <summary>
        /// lnReserved, which ADSI reads as authentication flags, is ignored here, and a user name
        /// given as user@domain is matched whole against sAMAccountName rather than taken as a user
        /// principal name as ADSI would.
        /// </summary>
        public object OpenDSObject(string lpszDNName, string lpszUserName, string lpszPassword, int lnReserved)
        {
            var all = ActiveDirectory.Load();
            if (lpszUserName != null)
            {
                string account = lpszUserName.Substring(lpszUserName.IndexOf('\\') + 1);
                if (!all.Any(e => e.All("sAMAccountName").OfType<string>().Contains(account, StringComparer.OrdinalIgnoreCase) && e.All("userPassword").Contains(lpszPassword)))
                    throw Home.Fail("Logon failure: unknown user name or bad password.");
            }
            if (scheme == "LDAP:") return new DirectoryObject(ActiveDirectory.Find(lpszDNName));
            string domain = lpszDNName.Substring(scheme.Length).Trim('/').Split('/')[0];
            var found = all.FirstOrDefault(e => e.All("objectClass").Contains("domainDNS") && e.All("name").OfType<string>().Contains(domain, StringComparer.OrdinalIgnoreCase));
            return new DirectoryObject(found ?? throw Home.Fail("The network path was not found: " + lpszDNName));
        }
    }

    /// <summary>What GetObject does with a moniker path, which Mono's VB runtime cannot bind.</summary>
    public static class Monikers
    {
        public static object GetObject(string PathName, string Class)
        {
            if (PathName != null && (PathName.StartsWith("LDAP://", StringComparison.OrdinalIgnoreCase) || PathName.StartsWith("GC://", StringComparison.OrdinalIgnoreCase)))
                return new DirectoryObject(ActiveDirectory.Find(PathName));
            if (PathName == "LDAP:" || PathName == "WinNT:") return new DirectoryNamespace(PathName);
            if (PathName != null && PathName.StartsWith("IIS://", StringComparison.OrdinalIgnoreCase)) return MetabaseKey.Open(PathName);
            return Microsoft.VisualBasic.Interaction.GetObject(PathName, Class);
        }
    }
}

namespace Common
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class StubMonikers
    {
        public static object GetObject(string PathName = null, string Class = null) => Stubs.Monikers.GetObject(PathName, Class);
    }
}

namespace InstallTool
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class StubMonikers
    {
        public static object GetObject(string PathName = null, string Class = null) => Stubs.Monikers.GetObject(PathName, Class);
    }
}
