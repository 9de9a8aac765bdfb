// Stand-in for CDO for Exchange Management (CDOEXM): the server, its storage groups and stores, read
// from the Exchange configuration in the stand-in directory.
using System;
using System.Linq;
using Stubs;

namespace CDOEXM
{
    public interface IDataSource2
    {
        string SourceURL { get; }
        void Open(string SourceURL, object ActiveConnection = null, int Mode = 0, int CreateOptions = -1, int Options = -1, string UserName = "", string Password = "");
    }

    /// <summary>An object of the Exchange configuration, opened by name (a server) or by its LDAP URL.</summary>
    public class ExchangeObject : IDataSource2
    {
        protected DirectoryEntry Entry;
        public string SourceURL => "LDAP://" + Entry.Dn;
        public IDataSource2 DataSource => this;

        public virtual void Open(string SourceURL, object ActiveConnection = null, int Mode = 0, int CreateOptions = -1, int Options = -1, string UserName = "", string Password = "")
        {
            Entry = ActiveDirectory.Find(SourceURL.Contains("://") ? SourceURL : "LDAP://" + SourceURL);
        }

        protected object[] Urls(string objectClass) =>
            ActiveDirectory.Load().Where(e => e.Dn.EndsWith("," + Entry.Dn, StringComparison.OrdinalIgnoreCase) && e.All("objectClass").Contains(objectClass))
                .Select(e => (object)("LDAP://" + e.Dn)).ToArray();
    }

    public class ExchangeServer : ExchangeObject
    {
        /// <summary>Opens the Exchange server of that computer name; an unknown server fails.</summary>
        public override void Open(string SourceURL, object ActiveConnection = null, int Mode = 0, int CreateOptions = -1, int Options = -1, string UserName = "", string Password = "")
        {
            Entry = ActiveDirectory.Load().FirstOrDefault(e => e.All("objectClass").Contains("msExchExchangeServer")
                && (SourceURL.Contains("=") ? ActiveDirectory.SameDn(e.Dn, SourceURL.Substring(SourceURL.IndexOf("://", StringComparison.Ordinal) + 3))
                    : string.Equals((string)e.Get("cn"), SourceURL, StringComparison.OrdinalIgnoreCase)));
            if (Entry == null) throw Home.Fail("The Exchange server was not found: " + SourceURL);
        }

        public object[] StorageGroups => Urls("msExchStorageGroup");
    }
    public class ExchangeServerClass : ExchangeServer { }

    public class StorageGroup : ExchangeObject
    {
        public object[] MailboxStoreDBs => Urls("msExchPrivateMDB");
        public object[] PublicStoreDBs => Urls("msExchPublicMDB");
    }
    public class StorageGroupClass : StorageGroup { }

    // New of the interop type makes its coclass, which InitGuids casts to: here the type derives from it.
    public class MailboxStoreDBClass : ExchangeObject { }
    public class MailboxStoreDB : MailboxStoreDBClass { }

    public class PublicStoreDBClass : ExchangeObject { }
    public class PublicStoreDB : PublicStoreDBClass { }
}
