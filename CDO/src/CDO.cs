/*
 * Declares managed wrappers for COM types of the CDO messaging library so .NET code can call them
 * directly. Each extern member marked InternalCall has no managed body; the runtime forwards the
 * call to the COM object and marshals strings as BSTRs and interfaces or VARIANTs as the
 * attributes say. The collection interfaces expose an indexer, Count, Add, Delete and a standard
 * enumerator. ItemClass and MessageClass are coclasses that implement several interfaces at once,
 * so one object can be used as a message, a body part or a data source.
 */
namespace CDO
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid must match the COM interface identifier exactly, because a cast to this interface
    /// queries the object by that id and fails at run time if they differ. With no InterfaceType
    /// attribute, calls are bound by vtable slot, so member order matters as well as names.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10c0), Guid("CD00012C-8B95-11D1-82DB-00C04FB1625D")]
    public interface IRecurrencePatterns : IEnumerable
    {
        /// <summary>
        /// DispId 0 makes the indexer the default member, so late-bound callers can index the
        /// collection without naming the property. Whether Index starts at 0 or 1 is decided by the
        /// COM object.
        /// </summary>
        [DispId(0)]
        IRecurrencePattern this[int Index] { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] get; }
        /// <summary>
        /// Removes by position, unlike IVariants.Delete, which is given the value to remove.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void Delete([In] int Index);
        /// <summary>
        /// Type goes across as a BSTR and the COM object hands back the new pattern, so callers
        /// configure it through the returned reference instead of looking it up by index
        /// afterwards.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] [return: MarshalAs(UnmanagedType.Interface)]
        IRecurrencePattern Add([In, MarshalAs(UnmanagedType.BStr)] string Type);
        /// <summary>
        /// DispId -4 is the standard new-enum id. The custom marshaler turns the COM enumerator
        /// into a managed IEnumerator, which is what lets foreach walk the collection. The
        /// marshaler is found by the assembly-qualified name in MarshalType, so that name must
        /// resolve at run time.
        /// </summary>
        [TypeLibFunc((short) 1), MethodImpl(MethodImplOptions.InternalCall), DispId(-4)] [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
    }

    /// <summary>
    /// Sink interface with one callback per arriving message; a managed class implements it to
    /// handle each message the event source passes in.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000026-8B95-11D1-82DB-00C04FB1625D")]
    public interface ISMTPOnArrival
    {
        /// <summary>
        /// EventStatus is passed by reference in both directions, so the handler can overwrite the
        /// status and the caller reads the new value after the call returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x100)]
        void OnArrival([In, MarshalAs(UnmanagedType.Interface)] IMessage Msg, [In, Out] ref CdoEventStatus EventStatus);
    }

    /// <summary>
    /// Its parameters match ISMTPOnArrival.OnArrival, including the by-reference status, so a
    /// method fitting one fits the other. ComVisible(false) keeps the delegate from being exported
    /// to COM.
    /// </summary>
    [ComVisible(false)]
    public delegate void ISMTPOnArrival_OnArrivalEventHandler([In, MarshalAs(UnmanagedType.Interface)] IMessage Msg, [In, Out] ref CdoEventStatus EventStatus);

    /// <summary>
    /// Same collection shape as IRecurrencePatterns, but it holds arbitrary values instead of
    /// interface pointers.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10c0), Guid("CD00012F-8B95-11D1-82DB-00C04FB1625D")]
    public interface IVariants : IEnumerable
    {
        /// <summary>
        /// MarshalAs Struct means each element travels as a VARIANT and arrives as a boxed managed
        /// value, such as a string or an int, so callers must cast it.
        /// </summary>
        [DispId(0)]
        object this[int Index] { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(1)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] get; }
        /// <summary>
        /// The item to remove is identified by value, not by index. The value is marshaled as a
        /// VARIANT and passed by reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void Delete([In, MarshalAs(UnmanagedType.Struct)] ref object Value);
        /// <summary>
        /// NewValue is converted to a VARIANT on the way in, so it must be a type the interop layer
        /// can represent that way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void Add([In, MarshalAs(UnmanagedType.Struct)] object NewValue);
        [TypeLibFunc((short) 1), DispId(-4), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.3300.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
    }

    /// <summary>
    /// ClassInterfaceType.None means no extra class interface is generated, so clients see only
    /// IItem, Item and IDataSource. Creating an instance with new asks COM to create the class
    /// registered under this Guid, which throws a COMException if that class is not registered.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), ComImport, Guid("CD000112-8B95-11D1-82DB-00C04FB1625D"), TypeLibType((short) 2)]
    public class ItemClass : IItem, Item, IDataSource
    {
        /// <summary>
        /// The requested interface is chosen by a name string and returned as IDispatch, so the
        /// result is a plain object that callers cast or use late-bound.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetInterface([In, MarshalAs(UnmanagedType.BStr)] string Interface);
        [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        public virtual extern interop.ado25.Stream GetStream();
        /// <summary>
        /// SpecialName with the let_ prefix marks a COM by-value property put for Configuration;
        /// because it surfaces as a method, callers set the configuration by calling it.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        public virtual extern void let_Configuration([In, MarshalAs(UnmanagedType.Interface)] CDO.Configuration pConfiguration);
        /// <summary>
        /// The IDataSource members carry no DispId and are reached only through the vtable. Source
        /// is marshaled as IUnknown, so any COM object can be passed, and InterfaceName names the
        /// interface to use on it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveToObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void OpenObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        /// <summary>
        /// Every parameter after SourceURL is optional. An omitted enum arrives as zero and an
        /// omitted string as null, and IDispatchConstant makes an omitted ActiveConnection cross as
        /// a null IDispatch rather than as a missing-value marker.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveTo([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// Unlike SaveTo, Open gives CreateOptions a default of -1 through DefaultParameterValue,
        /// so omitting it sends -1, not 0. Keep that difference when editing either signature.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Open([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional, DefaultParameterValue((interop.ado25.RecordCreateOptionsEnum) (-1))] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Save();
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveToContainer([In, MarshalAs(UnmanagedType.BStr)] string ContainerURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
    }

    [ClassInterface(ClassInterfaceType.None), ComImport, Guid("CD000001-8B95-11D1-82DB-00C04FB1625D"), TypeLibType((short) 2)]
    public partial class MessageClass : IMessage, Message, IDataSource, IBodyPart
    {
        /// <summary>
        /// The same let_ put accessor as in ItemClass, but bound to DispId 0x7f, so late-bound
        /// callers reach it under a different id on this class.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(0x7f)]
        public virtual extern void let_Configuration([In, MarshalAs(UnmanagedType.Interface)] CDO.Configuration pConfiguration);
        /// <summary>
        /// Reference and ReferenceType are passed along with URL, and the credentials are optional
        /// and cross as null when left out.
        /// </summary>
        [DispId(150), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IBodyPart AddRelatedBodyPart([In, MarshalAs(UnmanagedType.BStr)] string URL, [In, MarshalAs(UnmanagedType.BStr)] string Reference, [In] CdoReferenceType ReferenceType, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0x97)]
        public virtual extern IBodyPart AddAttachment([In, MarshalAs(UnmanagedType.BStr)] string URL, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// Flags has an explicit default of cdoSuppressNone, while the other optional enums in
        /// these classes fall back to zero.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x98)]
        public virtual extern void CreateMHTMLBody([In, MarshalAs(UnmanagedType.BStr)] string URL, [In, Optional, DefaultParameterValue(CdoMHTMLFlags.cdoSuppressNone)] CdoMHTMLFlags Flags, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// Forward, PostReply, Reply and ReplyAll each return an IMessage reference from the COM
        /// object for the caller to work on.
        /// </summary>
        [DispId(0x99), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IMessage Forward();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9a)]
        public virtual extern void Post();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9b)] [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IMessage PostReply();
        [DispId(0x9c), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IMessage Reply();
        [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9d)]
        public virtual extern IMessage ReplyAll();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9e)]
        public virtual extern void Send();
        [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9f)]
        public virtual extern interop.ado25.Stream GetStream();
        [return: MarshalAs(UnmanagedType.IDispatch)] [MethodImpl(MethodImplOptions.InternalCall), DispId(160)]
        public virtual extern object GetInterface([In, MarshalAs(UnmanagedType.BStr)] string Interface);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveToObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void OpenObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveTo([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Open([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional, DefaultParameterValue((interop.ado25.RecordCreateOptionsEnum) (-1))] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Save();
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveToContainer([In, MarshalAs(UnmanagedType.BStr)] string ContainerURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// Fields and DataSource are implemented explicitly for IBodyPart, so they are reachable
        /// only through an IBodyPart reference, not through a MessageClass variable.
        /// </summary>
        extern interop.ado25.Fields IBodyPart.Fields
        {
            [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
            get; 
        }
        extern IDataSource IBodyPart.DataSource
        {
            [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
            get; 
        }
        /// <summary>
        /// The -1 default is a C# default that the compiler inserts at each call site that omits
        /// Index; the COM object decides where a part added with -1 is placed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IBodyPart AddBodyPart([In] int Index = -1);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveToFile([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern interop.ado25.Stream GetEncodedContentStream();
        [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern interop.ado25.Stream GetDecodedContentStream();
        /// <summary>
        /// GetStream and GetInterface appear twice. The public forms carry DispIds, while these
        /// explicit forms fill the IBodyPart slots. A call on a MessageClass reference resolves to
        /// the public method, so reaching this one needs a cast to IBodyPart.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall)]
        extern interop.ado25.Stream IBodyPart.GetStream();
        /// <summary>
        /// Both arguments go as BSTRs, and the result comes back as a managed string converted from
        /// a BSTR.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern string GetFieldParameter([In, MarshalAs(UnmanagedType.BStr)] string FieldName, [In, MarshalAs(UnmanagedType.BStr)] string Parameter);
        /// <summary>
        /// Like GetStream, this fills the IBodyPart slot and is hidden behind the public
        /// GetInterface unless the object is cast to IBodyPart.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)]
        extern object IBodyPart.GetInterface([In, MarshalAs(UnmanagedType.BStr)] string Interface);
    }
}
