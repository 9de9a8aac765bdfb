/*
 * Binds a managed class to the COM folder object that its GUID names. ComImport makes `new
 * FolderClass()` create that COM object, and so does `new Folder()` through Folder's CoClass
 * attribute. Every member is extern with InternalCall and the Runtime code type, so the runtime
 * forwards each call to the COM object and no C# body runs. The members match IDataSource one for
 * one, plus IFolder's DataSource and Fields, by name and signature, which lets the class satisfy
 * both interfaces. ClassInterfaceType.None means no class interface is generated, so COM clients
 * see only the implemented interfaces.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace CDO
{
    /// <summary>
    /// COM coclass wrapper for a store folder, written like PersonClass: its fields and data
    /// source are reached through IFolder, the rest through IDataSource.
    /// </summary>
    [ComImport, Guid("CD000133-8B95-11D1-82DB-00C04FB1625D"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class FolderClass : IFolder, Folder, IDataSource
    {
        /// <summary>
        /// Returned as a COM interface pointer, so the open and save calls can be made through it
        /// as well as on the class itself.
        /// </summary>
        public virtual extern IDataSource DataSource { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The folder's fields as an ADO Fields collection from interop.ado25, marshalled as an
        /// interface pointer.
        /// </summary>
        public virtual extern interop.ado25.Fields Fields { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Source crosses as a bare IUnknown, so any COM object can be passed, and InterfaceName
        /// goes out as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SaveToObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void OpenObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        /// <summary>
        /// SourceURL names the item to write, while SaveToContainer takes the URL of the folder
        /// that will hold it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SaveTo([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// Declares the same defaults as IDataSource.Open, so arguments omitted on the class and
        /// omitted through the interface reach the COM object alike.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Open([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional, DefaultParameterValue(interop.ado25.RecordCreateOptionsEnum.adFailIfNotExists)] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Save();
        /// <summary>
        /// Takes the containing folder's URL, with the same optional arguments and defaults as
        /// SaveTo.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SaveToContainer([In, MarshalAs(UnmanagedType.BStr)] string ContainerURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
    }
}
