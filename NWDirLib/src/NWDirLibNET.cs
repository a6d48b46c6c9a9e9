/*
 * Declares the .NET bindings for a COM directory control and for the entry, collection and value
 * objects it hands out. Most members are late-bound through IDispatch by DispId. The CoClass
 * attribute on NWDir makes `new NWDir()` build an NWDirClass. That class creates the control
 * through the Visual Basic run time and forwards every call to it. Entries come back from
 * FindNextEntry, FindPrevEntry, FindEntry and the entries collection, and they are read and
 * written through INWEntry. The enums carry the numeric codes the control takes and returns, so
 * their values must stay exactly as declared.
 */
namespace NWDirLib
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using System;
    using System.Collections;
    
    
    /// <summary>
    /// Dispatch-only interface (InterfaceIsIDispatch): every call goes through IDispatch by DispId, so
    /// the DispId values, not the order of members, must match the component.
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable)]
    [Guid("4F021AE1-9E98-11D0-A808-00C04FDCD94A")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DNWDir
    {
        
        /// <summary>
        /// DispIds 12 to 20 follow the declaration order here, but dispatch matches the numbers and
        /// not the order. Renumbering a member sends its call to a different control method. The
        /// BStr return comes back as a .NET string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ContextFromFullName([MarshalAs(UnmanagedType.BStr)] string FullName);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string FullNameFromTreeAndContext([MarshalAs(UnmanagedType.BStr)] string TreeName, [MarshalAs(UnmanagedType.BStr)] string ContextName);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string TreeFromFullName([MarshalAs(UnmanagedType.BStr)] string FullName);
        
        /// <summary>
        /// SearchMode is [Optional]. A C# caller going through this interface or NWDir may omit it,
        /// and the compiler then passes default(NWSearchMode), which is 0 (SEARCH_SYNCHRONOUS).
        /// Scope is not optional and must always be given.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        void Search([MarshalAs(UnmanagedType.BStr)] string NameFilter, [MarshalAs(UnmanagedType.BStr)] string ClassFilter, NWSearchScope Scope, [MarshalAs(UnmanagedType.BStr)] string StartContext, [Optional()] NWSearchMode SearchMode);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        void StopSearch();
        
        /// <summary>
        /// FindNextEntry and FindPrevEntry take no arguments. Any position they step from must
        /// therefore be kept inside the control between calls, not in this process.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(17)]
        [return: MarshalAs(UnmanagedType.Interface)]
        NWEntry FindNextEntry();
        
        /// <summary>
        /// Takes the same arguments as Search, plus an optional Limit. When Limit is omitted
        /// through the interface, the compiler passes default(int), which is 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(18)]
        void SearchLimited([MarshalAs(UnmanagedType.BStr)] string NameFilter, [MarshalAs(UnmanagedType.BStr)] string ClassFilter, NWSearchScope Scope, [MarshalAs(UnmanagedType.BStr)] string StartContext, [Optional()] NWSearchMode SearchMode, [Optional()] int Limit);
        
        /// <summary>
        /// UnmanagedType.Struct marshals Key and Value as VARIANTs, so any value the control
        /// accepts can be passed for them.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        [return: MarshalAs(UnmanagedType.Interface)]
        NWEntry FindEntry([MarshalAs(UnmanagedType.BStr)] string Name, [Optional()] [MarshalAs(UnmanagedType.Struct)] object Key, [Optional()] [MarshalAs(UnmanagedType.Struct)] object Value);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        [return: MarshalAs(UnmanagedType.Interface)]
        NWEntry FindPrevEntry();
        
        /// <summary>
        /// -552 is the standard DISPID_ABOUTBOX, the id that containers use to ask an ActiveX
        /// control to show its About box.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-552)]
        void AboutBox();
    }
    
    /// <summary>
    /// The numeric value goes straight into the SearchMode argument of Search and SearchLimited. A
    /// value of 0 is also what an omitted SearchMode becomes.
    /// </summary>
    public enum NWSearchMode
    {
        SEARCH_SYNCHRONOUS = 0,
        SEARCH_ASYNCHRONOUS = 1,
    }
    
    /// <summary>
    /// Numbering starts at 1, so default(NWSearchScope) is 0 and matches no named member. Callers
    /// should pass a named scope explicitly.
    /// </summary>
    public enum NWSearchScope
    {
        SEARCH_SUBORDINATES = 1,
        SEARCH_SUBTREE = 2,
    }
    
    /// <summary>
    /// This is the event interface the control calls into, with DispIds 1 to 4. Each delegate below
    /// has the same parameter list as one of its members, so a handler can be attached per event.
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("4F021AE2-9E98-11D0-A808-00C04FDCD94A")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DNWDirEvents
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void RefreshViews();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void EntryAdded([MarshalAs(UnmanagedType.Interface)] NWEntry NewEntry);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        void EntryDeleted([MarshalAs(UnmanagedType.Interface)] NWEntry OldEntry);
        
        /// <summary>
        /// Results arrives as a VARIANT, so its runtime type is whatever the control puts in it.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        void SearchCompleted([MarshalAs(UnmanagedType.Struct)] object Results);
    }
    
    /// <summary>
    /// ComVisible(false) keeps these delegate types out of anything exported to COM. They are used
    /// only on the .NET side.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DNWDirEvents_RefreshViewsEventHandler();
    
    [ComVisible(false)]
    public delegate void _DNWDirEvents_EntryAddedEventHandler([MarshalAs(UnmanagedType.Interface)] NWEntry NewEntry);
    
    [ComVisible(false)]
    public delegate void _DNWDirEvents_EntryDeletedEventHandler([MarshalAs(UnmanagedType.Interface)] NWEntry OldEntry);
    
    [ComVisible(false)]
    public delegate void _DNWDirEvents_SearchCompletedEventHandler([MarshalAs(UnmanagedType.Struct)] object Results);
    
    /// <summary>
    /// The codes run consecutively from 0 to 27. A syntax number exchanged with the control maps
    /// onto a member only by this value.
    /// </summary>
    [Guid("8DC70502-D137-11D0-B652-00C04FC9717B")]
    public enum NWSyntaxIDs
    {
        SYN_UNKNOWN = 0,
        SYN_DIST_NAME = 1,
        SYN_CE_STRING = 2,
        SYN_CI_STRING = 3,
        SYN_PR_STRING = 4,
        SYN_NU_STRING = 5,
        SYN_CI_LIST = 6,
        SYN_BOOLEAN = 7,
        SYN_INTEGER = 8,
        SYN_OCTET_STRING = 9,
        SYN_TEL_NUMBER = 10,
        SYN_FAX_NUMBER = 11,
        SYN_NET_ADDRESS = 12,
        SYN_OCTET_LIST = 13,
        SYN_EMAIL_ADDRESS = 14,
        SYN_PATH = 15,
        SYN_REPLICA_POINTER = 16,
        SYN_OBJECT_ACL = 17,
        SYN_PO_ADDRESS = 18,
        SYN_TIMESTAMP = 19,
        SYN_CLASS_NAME = 20,
        SYN_STREAM = 21,
        SYN_COUNTER = 22,
        SYN_BACK_LINK = 23,
        SYN_TIME = 24,
        SYN_TYPED_NAME = 25,
        SYN_HOLD = 26,
        SYN_INTERVAL = 27,
    }
    
    /// <summary>
    /// ClassInterface None means the class exposes only the interfaces it lists. Calls on its
    /// extern members go through the runtime's COM wrapper. DispIds differ between the collection
    /// classes: here Refresh is 2, Remove 3 and Add 4, while NWFieldTypesClass uses Remove 2 and
    /// Refresh 3.
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("A241A312-BCC7-11D0-B634-00C04FC9717B")]
    public class NWLayoutDescriptionsClass : INWLayoutDescriptions, NWLayoutDescriptions, IEnumerable
    {
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void Refresh();
        
        /// <summary>
        /// Index goes across as a VARIANT. The bool that comes back is the control's own result.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern bool Remove([MarshalAs(UnmanagedType.Struct)] object Index);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern bool Add([MarshalAs(UnmanagedType.Interface)] NWLayoutDescription Layout);
        
        /// <summary>
        /// DispId -4 is DISPID_NEWENUM. The custom marshaler turns the IEnumVARIANT the control
        /// returns into a .NET IEnumerator, so a foreach over the collection walks the control's
        /// items.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
    }
    
    /// <summary>
    /// This collection exposes only enumeration, through the same DISPID_NEWENUM and marshaler
    /// pattern as the other collection classes.
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("F6A00F61-C6A6-11D0-A80A-00C04FDCD94A")]
    public class NWPicturesClass : INWPictures, NWPictures, IEnumerable
    {
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
    }
    
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("970294B4-D1F3-11D0-B653-00C04FC9717B")]
    public class NWFieldTypesClass : INWFieldTypes, NWFieldTypes, System.Collections.IEnumerable
    {
        
        /// <summary>
        /// The order here is Remove before Refresh, the reverse of NWLayoutDescriptionsClass.
        /// Copying the DispIds from one class to the other would invoke the wrong method.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern bool Remove([MarshalAs(UnmanagedType.Struct)] object Index);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void Refresh();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern bool Add([MarshalAs(UnmanagedType.Interface)] NWFieldType FieldType);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
    }
    
    /// <summary>
    /// The enum has no [Flags] attribute. A combined value such as 3 therefore prints as "3" from
    /// ToString. The Entry and Field groups reuse bit values (EntryBrowse and FieldCompare are both
    /// 1), so the group a value belongs to must be known from context. ToString on 1 may print
    /// either name.
    /// </summary>
    [Guid("B3D569DC-0927-11D1-B6AE-00C04FC9717B")]
    public enum NWPrivileges
    {
        EntryBrowse = 1,
        EntryAdd = 2,
        EntryDelete = 4,
        EntryRename = 8,
        EntrySupervisor = 16,
        /// <summary>
        /// 31 is 1 + 2 + 4 + 8 + 16, which covers every Entry bit.
        /// </summary>
        EntryMask = 31,
        FieldCompare = 1,
        FieldRead = 2,
        FieldWrite = 4,
        FieldSelf = 8,
        FieldSupervisor = 32,
        /// <summary>
        /// 47 is 1 + 2 + 4 + 8 + 32. Bit 16 is not part of the Field group, so masking a field
        /// value with 47 clears it.
        /// </summary>
        FieldMask = 47,
    }
    
    public enum NWNameSpaceType
    {
        NWNS_DOS = 0,
        NWNS_MACINTOSH = 1,
        NWNS_UNIX = 2,
        NWNS_FTAM = 3,
        NWNS_LONG = 4,
    }
    
    /// <summary>
    /// Values 0 to 11 are consecutive, and AT_COUNT is 13. No member carries 12, so a 12 from the
    /// control converts to an unnamed enum value rather than throwing.
    /// </summary>
    public enum NWNetAddressType
    {
        AT_IPX = 0,
        AT_IP = 1,
        AT_SDLC = 2,
        AT_TOKENRING_ETHERNET = 3,
        AT_OSI = 4,
        AT_APPLETALK = 5,
        AT_NETBEUI = 6,
        AT_SOCKADDR = 7,
        AT_UDP = 8,
        AT_TCP = 9,
        AT_UDP6 = 10,
        AT_TCP6 = 11,
        AT_COUNT = 13,
    }
    
    /// <summary>
    /// In this collection Add is 3, Remove 4 and Refresh 5, which is a third numbering of the same
    /// member names.
    /// </summary>
    [ComImport()]
    [Guid("11D53067-A533-11D0-B613-00C04FC9717B")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class NWEntriesClass : INWEntries, NWEntries, System.Collections.IEnumerable
    {
        
        /// <summary>
        /// Creates an entry from a layout name and an entry name. The control's NWEntry is returned
        /// as a runtime-wrapped COM interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern NWEntry Add([MarshalAs(UnmanagedType.BStr)] string LayoutName, [MarshalAs(UnmanagedType.BStr)] string EntryName);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern bool Remove([MarshalAs(UnmanagedType.Struct)] object Index);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void Refresh();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
    }
    
    /// <summary>
    /// Only Add (DispId 2) and enumeration are declared for this collection.
    /// </summary>
    [ComImport()]
    [Guid("4E7374E7-BC22-11D0-B633-00C04FC9717B")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class NWFieldDescriptionsClass : INWFieldDescriptions, NWFieldDescriptions, System.Collections.IEnumerable
    {
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern bool Add([MarshalAs(UnmanagedType.Interface)] NWFieldDescription FieldDescription);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=1.0.5000.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern System.Collections.IEnumerator GetEnumerator();
    }
    
    /// <summary>
    /// The extern members are dispatched through the COM object created from this class's Guid.
    /// DispIds 12, 14, 15 and 17 must stay equal to the ones INWEntry declares, because INWEntry
    /// calls reach the same object by those numbers.
    /// </summary>
    [ComImport()]
    [Guid("B887E265-9EEE-11D0-B605-00C04FC9717B")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class NWEntryClass : INWEntry, NWEntry
    {
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern bool LoadFieldValueFromFile([MarshalAs(UnmanagedType.BStr)] string FieldName, [MarshalAs(UnmanagedType.BStr)] string FileName);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern bool SetFieldValue([MarshalAs(UnmanagedType.BStr)] string FieldName, [MarshalAs(UnmanagedType.Struct)] object Value);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern bool ValidatePassword([MarshalAs(UnmanagedType.BStr)] string Password);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern bool Update();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        public virtual extern void Abort();
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern NWEntry Move([MarshalAs(UnmanagedType.BStr)] string NewFullName);
        
        /// <summary>
        /// DefaultValue and ForceAsArray are optional VARIANTs. The result is also a VARIANT, so
        /// callers must cast it to the type they expect.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(17)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object GetFieldValue([MarshalAs(UnmanagedType.BStr)] string FieldName, [Optional()] [MarshalAs(UnmanagedType.Struct)] object DefaultValue, [Optional()] [MarshalAs(UnmanagedType.Struct)] object ForceAsArray);
        
        /// <summary>
        /// OverwriteExisting is an optional VARIANT and not a bool, so it is passed as any value
        /// the control accepts.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(18)]
        public virtual extern bool SaveFieldValueToFile([MarshalAs(UnmanagedType.BStr)] string FieldName, [MarshalAs(UnmanagedType.BStr)] string FileName, [Optional()] [MarshalAs(UnmanagedType.Struct)] object OverwriteExisting);
        
        /// <summary>
        /// OldPassword is optional. When it is omitted through the interface, the value the
        /// compiler supplies for an optional object parameter is what reaches the control.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        public virtual extern void SetPassword([MarshalAs(UnmanagedType.BStr)] string NewPassword, [Optional()] [MarshalAs(UnmanagedType.Struct)] object OldPassword);
        
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        public virtual extern bool AddFieldValue([MarshalAs(UnmanagedType.BStr)] string FieldName, [MarshalAs(UnmanagedType.Struct)] object Value);
    }
    
    /// <summary>
    /// Coclass interface of the directory control: _DNWDir with the name of the logged-in account.
    /// </summary>
    [ComImport()]
    [Guid("4F021AE1-9E98-11D0-A808-00C04FDCD94A")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [CoClass(typeof(NWDirClass))]
    public interface NWDir : _DNWDir
    {
        /// <summary>
        /// This is the only member NWDir adds to _DNWDir. It carries no DispId attribute, unlike
        /// the inherited members.
        /// </summary>
        string LoginName { get; }
    }
    
    /// <summary>
    /// The class behind NWDir. It does not create the control by its Guid (Mono has no COM): it asks
    /// the Visual Basic run time for the control by its ProgId and hands each member on to it.
    /// </summary>
    public class NWDirClass : NWDir
    {
        /// <summary>
        /// A field initializer runs in every NWDirClass constructor, so each instance owns a
        /// separate control object. If the ProgId cannot be created or the object does not give the
        /// NWDir interface, the exception escapes the constructor and no instance is made.
        /// </summary>
        private readonly NWDir control = (NWDir)Microsoft.VisualBasic.Interaction.CreateObject("NWDirLib.NWDir");
        
        public virtual string LoginName => control.LoginName;
        public virtual string ContextFromFullName(string FullName) => control.ContextFromFullName(FullName);
        public virtual string FullNameFromTreeAndContext(string TreeName, string ContextName) => control.FullNameFromTreeAndContext(TreeName, ContextName);
        public virtual string TreeFromFullName(string FullName) => control.TreeFromFullName(FullName);
        /// <summary>
        /// These implementations carry no [Optional] attributes. Code holding an NWDirClass
        /// reference must pass every argument, while code going through NWDir may omit SearchMode.
        /// </summary>
        public virtual void Search(string NameFilter, string ClassFilter, NWSearchScope Scope, string StartContext, NWSearchMode SearchMode) => control.Search(NameFilter, ClassFilter, Scope, StartContext, SearchMode);
        public virtual void StopSearch() => control.StopSearch();
        public virtual NWEntry FindNextEntry() => control.FindNextEntry();
        /// <summary>
        /// Limit is forwarded unchanged, including 0 when a caller through the interface left it
        /// out.
        /// </summary>
        public virtual void SearchLimited(string NameFilter, string ClassFilter, NWSearchScope Scope, string StartContext, NWSearchMode SearchMode, int Limit) => control.SearchLimited(NameFilter, ClassFilter, Scope, StartContext, SearchMode, Limit);
        /// <summary>
        /// Key and Value are forwarded as given, without checks or defaults added here.
        /// </summary>
        public virtual NWEntry FindEntry(string Name, object Key, object Value) => control.FindEntry(Name, Key, Value);
        public virtual NWEntry FindPrevEntry() => control.FindPrevEntry();
        public virtual void AboutBox() => control.AboutBox();
    }
    
    /// <summary>
    /// The entry members the program calls, with the DispIds NWEntryClass gives them.
    /// </summary>
    [ComImport()]
    [Guid("4BB3D261-19F0-486B-9C8C-636E851738C3")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface INWEntry
    {
        [DispId(12)]
        bool SetFieldValue([MarshalAs(UnmanagedType.BStr)] string FieldName, [MarshalAs(UnmanagedType.Struct)] object Value);
        
        [DispId(14)]
        bool Update();
        
        [DispId(15)]
        void Abort();
        
        /// <summary>
        /// The DispIds here must match NWEntryClass, because both describe calls on the same
        /// dispatch object. Only these four entry members are reachable through an NWEntry
        /// reference.
        /// </summary>
        [DispId(17)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetFieldValue([MarshalAs(UnmanagedType.BStr)] string FieldName, [Optional()] [MarshalAs(UnmanagedType.Struct)] object DefaultValue, [Optional()] [MarshalAs(UnmanagedType.Struct)] object ForceAsArray);
    }
    
    /// <summary>
    /// Shares its Guid with INWEntry, so a cast to either interface asks the COM object for the
    /// same interface id. Because of the CoClass attribute, `new NWEntry()` creates an
    /// NWEntryClass.
    /// </summary>
    [ComImport()]
    [Guid("4BB3D261-19F0-486B-9C8C-636E851738C3")]
    [CoClass(typeof(NWEntryClass))]
    public interface NWEntry : INWEntry
    {
    }
    
    /// <summary>
    /// An octet string value: Data holds its bytes.
    /// </summary>
    [ComImport()]
    [Guid("7DBED763-D02D-405D-BF25-D3A09154327A")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [CoClass(typeof(NWOctetStringClass))]
    public interface NWOctetString
    {
        /// <summary>
        /// Data is typed object, so it can hold a byte array or any other value. The code does not
        /// check its type.
        /// </summary>
        object Data { get; set; }
    }
    
    /// <summary>
    /// This is an ordinary .NET class, not a ComImport one. `new NWOctetString()` gives a plain
    /// object whose Data starts as null and holds whatever is assigned to it.
    /// </summary>
    public class NWOctetStringClass : NWOctetString
    {
        public virtual object Data { get; set; }
    }
    
    // Interfaces the collection classes above implement; nothing calls their members.
    [ComImport()] [Guid("2D9D4A09-7DA9-497D-A1C6-258B8EDF574F")] [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)] public interface INWLayoutDescriptions { }
    /// <summary>
    /// In each pair, the I-prefixed interface and the plain one share a Guid. A cast of a COM
    /// object to either of them therefore requests the same interface id.
    /// </summary>
    [ComImport()] [Guid("2D9D4A09-7DA9-497D-A1C6-258B8EDF574F")] public interface NWLayoutDescriptions : INWLayoutDescriptions { }
    /// <summary>
    /// This is the parameter type of NWLayoutDescriptionsClass.Add. Since it has no members, an
    /// instance can only be handed on, not inspected.
    /// </summary>
    [ComImport()] [Guid("17A6D96F-8B41-44BB-AB81-6E939E6A432C")] [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)] public interface NWLayoutDescription { }
    [ComImport()] [Guid("86643F33-1FF6-46FF-BB74-79CD8144BB98")] [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)] public interface INWPictures { }
    [ComImport()] [Guid("86643F33-1FF6-46FF-BB74-79CD8144BB98")] public interface NWPictures : INWPictures { }
    [ComImport()] [Guid("A5C1C6E0-5399-4278-A5D4-34F11CE1F423")] [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)] public interface INWFieldTypes { }
    [ComImport()] [Guid("A5C1C6E0-5399-4278-A5D4-34F11CE1F423")] public interface NWFieldTypes : INWFieldTypes { }
    /// <summary>
    /// This is the parameter type of NWFieldTypesClass.Add, and it is handed on unchanged.
    /// </summary>
    [ComImport()] [Guid("4C05B9E2-F87D-4AD5-841F-BFCFB3A1F461")] [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)] public interface NWFieldType { }
    [ComImport()] [Guid("FE53240E-DC52-4013-936A-3363A8A6E10E")] [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)] public interface INWEntries { }
    [ComImport()] [Guid("FE53240E-DC52-4013-936A-3363A8A6E10E")] public interface NWEntries : INWEntries { }
    [ComImport()] [Guid("B405E2F7-56EF-4D0E-9EF6-C5C38E3D443E")] [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)] public interface INWFieldDescriptions { }
    [ComImport()] [Guid("B405E2F7-56EF-4D0E-9EF6-C5C38E3D443E")] public interface NWFieldDescriptions : INWFieldDescriptions { }
    /// <summary>
    /// This is the parameter type of NWFieldDescriptionsClass.Add. With no members, its values pass
    /// through .NET code opaquely.
    /// </summary>
    [ComImport()] [Guid("E677C193-29E5-4C59-A5CA-BB7FA11C6DA6")] [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)] public interface NWFieldDescription { }
}
