namespace CDO {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    ///The AppointmentClass type exposes the following members.
    ///</summary>
    [Guid("CD000100-8B95-11D1-82DB-00C04FB1625D")]
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class AppointmentClass : IAppointment, Appointment, IBodyPart, IDataSource {
        
        /// <summary>
        /// Property definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(8)]
        public extern virtual void let_Configuration([In, MarshalAs(UnmanagedType.Interface)] Configuration pConfiguration);
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(201)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CalendarMessage Accept();
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(202)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CalendarMessage AcceptTentative();
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(203)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CalendarMessage Cancel([In, Optional, MarshalAs(UnmanagedType.BStr)] string EmailList, [In, Optional] bool CleanupCalendar, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(205)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CalendarMessage CreateRequest();
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(206)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CalendarMessage Decline([In, Optional] bool CleanupCalendar, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(211)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CalendarMessage Invite([In, MarshalAs(UnmanagedType.BStr)] string EmailList);
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(212)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual CalendarMessage Publish();
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(217)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual Appointment GetFirstInstance([In] System.DateTime MinDate, [In] System.DateTime MaxDate);
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(218)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual Appointment GetNextInstance();
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(219)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public extern virtual object GetInterface([In, MarshalAs(UnmanagedType.BStr)] string Interface);
        
        /// <summary>
        /// Method definition for Appointment interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(220)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual Appointment GetRecurringMaster([In, Optional, MarshalAs(UnmanagedType.BStr)] string CalendarLocation, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);

        /// <summary>
        /// Property definition for IBodyPart interface
        ///</summary>
        extern interop.ado25.Fields IBodyPart.Fields {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Property definition for IBodyPart interface
        ///</summary>
        extern IDataSource IBodyPart.DataSource {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Method definition for IBodyPart interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual IBodyPart AddBodyPart([In] int Index = -1);
        
        /// <summary>
        /// Method definition for IBodyPart interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void SaveToFile([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        /// <summary>
        /// Method definition for IBodyPart interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual interop.ado25.Stream GetEncodedContentStream();
        
        /// <summary>
        /// Method definition for IBodyPart interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual interop.ado25.Stream GetDecodedContentStream();
        
        /// <summary>
        /// Method definition for IBodyPart interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual interop.ado25.Stream GetStream();
        
        /// <summary>
        /// Method definition for IBodyPart interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public extern virtual string GetFieldParameter([In, MarshalAs(UnmanagedType.BStr)] string FieldName, [In, MarshalAs(UnmanagedType.BStr)] string Parameter);
        
        /// <summary>
        /// Method definition for IBodyPart interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        extern object IBodyPart.GetInterface([In, MarshalAs(UnmanagedType.BStr)] string Interface);

        /// <summary>
        /// Method definition for IDataSource interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void SaveToObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        
        /// <summary>
        /// Method definition for IDataSource interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void OpenObject([In, MarshalAs(UnmanagedType.IUnknown)] object Source, [In, MarshalAs(UnmanagedType.BStr)] string InterfaceName);
        
        /// <summary>
        /// Method definition for IDataSource interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void SaveTo([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant()] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        
        /// <summary>
        /// Method definition for IDataSource interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void Open([In, MarshalAs(UnmanagedType.BStr)] string SourceURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant()] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional, DefaultParameterValue(interop.ado25.RecordCreateOptionsEnum.adFailIfNotExists)] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
        
        /// <summary>
        /// Method definition for IDataSource interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void Save();
        
        /// <summary>
        /// Method definition for IDataSource interface
        ///</summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public extern virtual void SaveToContainer([In, MarshalAs(UnmanagedType.BStr)] string ContainerURL, [In, Optional, MarshalAs(UnmanagedType.IDispatch), IDispatchConstant()] object ActiveConnection, [In, Optional] interop.ado25.ConnectModeEnum Mode, [In, Optional] interop.ado25.RecordCreateOptionsEnum CreateOptions, [In, Optional] interop.ado25.RecordOpenOptionsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserName, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Password);
    }
}
