// Stand-in for Active Directory Service Interfaces (interop.activeds) on the stand-in directory.
using System;
using System.Linq;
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
}

namespace Stubs
{
    /// <summary>A directory entry as ADSI hands it out: Get and Put work on a copy that SetInfo writes back.</summary>
    public partial class DirectoryObject : interop.activeds.IADs
    {
        protected DirectoryEntry Entry;
        public DirectoryObject(DirectoryEntry entry) { Entry = entry; }

        public string Name => Entry.Rdn;
        public string ADsPath => "LDAP://" + Entry.Dn;
        public object Get(string bstrName) => Entry.Get(bstrName);
        public void Put(string bstrName, object vProp) => Entry.Put(bstrName, vProp);
        public void GetInfo() => Entry = ActiveDirectory.Find(ADsPath);

        public void SetInfo()
        {
            var all = ActiveDirectory.Load();
            int i = all.FindIndex(e => ActiveDirectory.SameDn(e.Dn, Entry.Dn));
            if (i >= 0) all[i] = Entry; else all.Add(Entry);
            ActiveDirectory.Save(all);
        }
    }

    /// <summary>What GetObject does with a moniker path, which Mono's VB runtime cannot bind.</summary>
    public static class Monikers
    {
        public static object GetObject(string PathName, string Class)
        {
            if (PathName != null && (PathName.StartsWith("LDAP://", StringComparison.OrdinalIgnoreCase) || PathName.StartsWith("GC://", StringComparison.OrdinalIgnoreCase)))
                return new DirectoryObject(ActiveDirectory.Find(PathName));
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
