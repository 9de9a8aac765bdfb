using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace CDO
{
    /// <summary>
    /// The IMessage members that the store sink calls, beside the members in CDO.cs.
    /// </summary>
    public partial class MessageClass
    {
        public virtual extern IDataSource DataSource { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        public virtual extern IBodyPart BodyPart { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        public virtual extern interop.ado25.Fields Fields { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
