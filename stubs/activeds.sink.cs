// Stand-in for ADSI's user and group interfaces (interop.activeds IADsUser, IADsGroup, IADsMembers) on
// the stand-in directory: a group's members are the DNs in its "member" values, groups may nest.
// Also the GetObject module of the SpamAssassinSink namespace (see activeds.cs).
using System;
using System.Collections;
using System.Linq;
using Stubs;

namespace interop.activeds
{
    public interface IADsUser : IADs { }

    public interface IADsGroup : IADs
    {
        bool IsMember(string bstrMember);
        IADsMembers Members();
    }

    public interface IADsMembers : IEnumerable
    {
        object Filter { get; set; }
    }
}

namespace Stubs
{
    public partial class DirectoryObject : interop.activeds.IADsUser, interop.activeds.IADsGroup
    {
        /// <summary>The group's members as the directory holds them now.</summary>
        string[] MemberDns => ActiveDirectory.Find(ADsPath).All("member").Select(m => Convert.ToString(m)).ToArray();

        /// <summary>Direct membership only, as ADSI answers it.</summary>
        public bool IsMember(string bstrMember)
        {
            string dn = ActiveDirectory.Find(bstrMember).Dn;
            return MemberDns.Any(m => ActiveDirectory.SameDn(m, dn));
        }

        public interop.activeds.IADsMembers Members() => new DirectoryMembers(MemberDns);
    }

    /// <summary>A group's members; Filter (an array of class names) limits them to those classes.</summary>
    public class DirectoryMembers : interop.activeds.IADsMembers
    {
        readonly string[] dns;
        public DirectoryMembers(string[] dns) { this.dns = dns; }
        public object Filter { get; set; }

        public IEnumerator GetEnumerator()
        {
            var classes = (Filter as object[] ?? new object[0]).Select(c => Convert.ToString(c)).ToArray();
            var entries = ActiveDirectory.Load();
            return dns.Select(dn => entries.FirstOrDefault(e => ActiveDirectory.SameDn(e.Dn, dn))).Where(e => e != null)
                .Where(e => classes.Length == 0 || e.All("objectClass").Any(c => classes.Contains(Convert.ToString(c), StringComparer.OrdinalIgnoreCase)))
                .Select(e => new DirectoryObject(e)).GetEnumerator();
        }
    }
}

namespace SpamAssassinSink
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class StubMonikers
    {
        public static object GetObject(string PathName = null, string Class = null) => Stubs.Monikers.GetObject(PathName, Class);
    }
}
