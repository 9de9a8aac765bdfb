/*
 * Declares a creatable COM class, identified by its GUID, whose methods are all extern and
 * forwarded by the runtime to the underlying COM object, so no managed logic runs here.
 * ClassInterfaceType.None means callers reach members only through the listed interfaces. The
 * members load and store the object's data by URL, through another COM object or into a container,
 * and can return it as a stream.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace CDO
{
    [ComImport, Guid("CD000107-8B95-11D1-82DB-00C04FB1625D"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public partial class PersonClass : IPerson, Person, IMailbox, IDataSource
    {
        /// <summary>
        /// SpecialName and the let_ prefix make this a COM property-put at dispatch ID 3 that
        /// attaches a Configuration object.
        /// </summary>
        [SpecialName]
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void let_Configuration([In, MarshalAs(UnmanagedType.Interface)] Configuration pConfiguration);
        /// <summary>
        /// The ADO Stream result is marshalled as a plain COM interface pointer, not as IDispatch.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern interop.ado25.Stream GetVCardStream();
        /// <summary>
        /// Takes an interface name as a string and returns the match late-bound as IDispatch.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(21), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern object GetInterface([In, MarshalAs(UnmanagedType.BStr)] string Interface);
        /// <summary>
        /// Source is passed as raw IUnknown, and InterfaceName names the interface to use on it;
        /// OpenObject below has the same signature.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SaveToObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void OpenObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        /// <summary>
        /// ActiveConnection is marshalled as IDispatch, and every parameter after SourceURL is
        /// optional with no default declared, unlike in Open.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SaveTo([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// CreateOptions defaults to adFailIfNotExists, so a call that omits it fails when
        /// SourceURL does not exist.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Open([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional, DefaultParameterValue(interop.ado25.RecordCreateOptionsEnum.adFailIfNotExists)] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Save();
        /// <summary>
        /// Uses the same optional parameters as SaveTo but takes a container URL instead.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SaveToContainer([In, MarshalAs(UnmanagedType.BStr)] string ContainerURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
    }
}
