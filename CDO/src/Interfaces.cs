/*
 * Declares the COM interfaces, each fixed by its GUID, through which managed code reaches the CDO
 * objects, plus three enumerations. IMessage, IPerson and IFolder each give DataSource, an
 * IDataSource that carries the open and save calls, and Fields, an ADO Fields collection. IMessage
 * also gives BodyPart, whose GetStream yields content as an ADO Stream. For a ComImport interface
 * the declaration order sets the vtable slot each call uses, so members must keep their order.
 */
namespace CDO
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The interfaces and enumerations that the coclasses of this library implement and pass,
    /// with the members those classes implement explicitly and those the store sink calls.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000029-8B95-11D1-82DB-00C04FB1625D")]
    public interface IDataSource
    {
        /// <summary>
        /// Source is marshalled as IUnknown, so any COM object can be passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SaveToObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void OpenObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        /// <summary>
        /// Optional arguments without DefaultParameterValue are filled in by the compiler: enums
        /// with zero, strings with null, and ActiveConnection, because of IDispatchConstant, with a
        /// null IDispatch wrapper.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SaveTo([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// Only CreateOptions has a DefaultParameterValue, so omitting it asks for
        /// adFailIfNotExists rather than the zero that SaveTo's omitted options get.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Open([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional, DefaultParameterValue(interop.ado25.RecordCreateOptionsEnum.adFailIfNotExists)] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        /// <summary>
        /// With no arguments, the target can only come from the object's own state, set by an
        /// earlier open or save call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Save();
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SaveToContainer([In, MarshalAs(UnmanagedType.BStr)] string ContainerURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
    }

    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000021-8B95-11D1-82DB-00C04FB1625D")]
    public interface IBodyPart
    {
        interop.ado25.Fields Fields { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        IDataSource DataSource { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Gives the part's content as an ADO Stream rather than as field values.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
        interop.ado25.Stream GetStream();
        /// <summary>
        /// The named interface comes back as IDispatch typed object, so callers must cast it to the
        /// interface they asked for.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetInterface([In, MarshalAs(UnmanagedType.BStr)] string Interface);
    }

    /// <summary>
    /// Reaches its body through the BodyPart property instead of deriving from IBodyPart.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000020-8B95-11D1-82DB-00C04FB1625D")]
    public interface IMessage
    {
        IDataSource DataSource { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        IBodyPart BodyPart { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        interop.ado25.Fields Fields { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Its address properties have getters only, so no address can be set through this interface.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000106-8B95-11D1-82DB-00C04FB1625D")]
    public interface IPerson
    {
        IDataSource DataSource { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        interop.ado25.Fields Fields { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        string Email { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        string Email2 { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        string Email3 { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000132-8B95-11D1-82DB-00C04FB1625D")]
    public interface IFolder
    {
        IDataSource DataSource { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        interop.ado25.Fields Fields { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// IItem, IAppointment, IRecurrencePattern and IMailbox declare no members: a holder can pass
    /// such a reference on or cast it, but can call nothing through it.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000110-8B95-11D1-82DB-00C04FB1625D")]
    public interface IItem { }

    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000125-8B95-11D1-82DB-00C04FB1625D")]
    public interface IAppointment { }

    [ComImport, TypeLibType((short) 0x10c0), Guid("CD00012B-8B95-11D1-82DB-00C04FB1625D")]
    public interface IRecurrencePattern { }

    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000124-8B95-11D1-82DB-00C04FB1625D")]
    public interface IMailbox { }

    /// <summary>
    /// Configuration and CalendarMessage carry no CoClass attribute, so C# `new` cannot be applied
    /// to them.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000022-8B95-11D1-82DB-00C04FB1625D")]
    public interface Configuration { }

    [ComImport, TypeLibType((short) 0x10c0), Guid("CD000122-8B95-11D1-82DB-00C04FB1625D")]
    public interface CalendarMessage { }

    /// <summary>
    /// The status a sink hands back: 0 lets the next sink run, and 1 skips the sinks that remain.
    /// </summary>
    public enum CdoEventStatus
    {
        cdoRunNextSink = 0,
        cdoSkipRemainingSinks = 1
    }

    public enum CdoReferenceType
    {
        cdoRefTypeId = 0,
        cdoRefTypeLocation = 1
    }

    /// <summary>
    /// Bit flags meant to be OR-ed: each suppress value is a distinct power of two, and 0
    /// suppresses nothing.
    /// </summary>
    public enum CdoMHTMLFlags
    {
        cdoSuppressNone = 0,
        cdoSuppressImages = 1,
        cdoSuppressBGSounds = 2,
        cdoSuppressFrames = 4,
        cdoSuppressObjects = 8,
        cdoSuppressStyleSheets = 16,
        /// <summary>
        /// 31 is 1 + 2 + 4 + 8 + 16, every suppress flag at once, so a flag added later is covered
        /// only if this value is raised too.
        /// </summary>
        cdoSuppressAll = 31
    }
}
