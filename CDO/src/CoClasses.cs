/*
 * Five COM interfaces, each deriving from the I-prefixed interface that has the same GUID. The
 * CoClass attribute on each makes C# `new` of the interface create the class it names.
 */
namespace CDO
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Coclass interfaces: `New` of one of these makes its CoClass.
    /// </summary>
    [ComImport, Guid("CD000110-8B95-11D1-82DB-00C04FB1625D"), CoClass(typeof(ItemClass))]
    public interface Item : IItem { }

    [ComImport, Guid("CD000020-8B95-11D1-82DB-00C04FB1625D"), CoClass(typeof(MessageClass))]
    public interface Message : IMessage { }

    [ComImport, Guid("CD000106-8B95-11D1-82DB-00C04FB1625D"), CoClass(typeof(PersonClass))]
    public interface Person : IPerson { }

    [ComImport, Guid("CD000125-8B95-11D1-82DB-00C04FB1625D"), CoClass(typeof(AppointmentClass))]
    public interface Appointment : IAppointment { }

    /// <summary>
    /// FolderClass also lists Folder among its own interfaces, so a created object casts to Folder
    /// as well as to IFolder.
    /// </summary>
    [ComImport, Guid("CD000132-8B95-11D1-82DB-00C04FB1625D"), CoClass(typeof(FolderClass))]
    public interface Folder : IFolder { }
}
