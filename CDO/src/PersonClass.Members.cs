/*
 * Adds to the partial PersonClass the properties a caller reads from a person object. All are
 * extern, so the runtime forwards each get to the COM object and no managed body runs. The three
 * Email getters return BSTRs, which the marshaller turns into managed strings.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace CDO
{
    /// <summary>
    /// The IPerson members that the store sink calls, beside the members in PersonClass.cs.
    /// </summary>
    public partial class PersonClass
    {
        public virtual extern IDataSource DataSource { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        public virtual extern interop.ado25.Fields Fields { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Email, Email2 and Email3 read three separate addresses, and none can be set here.
        /// </summary>
        public virtual extern string Email { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern string Email2 { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern string Email3 { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }
}
