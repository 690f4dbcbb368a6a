/*
 * Declares a COM interface that .NET code uses to call an existing COM object, identified by GUID,
 * with every member bound to a fixed DispId. Strings cross as BSTR, objects as IDispatch and
 * StructuredDataClass values as interface pointers. Many members come in parallel families, one
 * addressed by a string vKey or vPath and one by a 16-bit short. Each get_ and set_ pair shares
 * one DispId, which makes them a single indexed COM property. Nearly every parameter is passed by
 * reference with In and Out, so the callee can rewrite the caller's variables.
 */
namespace eDocArrangeDll {
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    
    
    /// <summary>
    /// The runtime locates this interface on a COM object by the GUID below when the object is cast
    /// to it, so a changed GUID makes that cast throw InvalidCastException. There is no
    /// InterfaceType attribute, so the interface is treated as dual and early-bound calls go
    /// through the vtable in declaration order. Reordering, inserting or removing members shifts
    /// every later slot and sends calls to the wrong method. The TypeLibType flags describe the
    /// interface as hidden, dual, non-extensible and dispatchable.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("8EF22F4E-8387-4506-88E8-A490B663791C")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface _StructuredDataClass {
        
        /// <summary>
        /// Read accessor keyed by a string. The key travels as a BSTR in both directions, so after
        /// the call the caller's variable holds whatever the callee left in it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027096)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_DataType([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey);
        
        /// <summary>
        /// Same key-in, BSTR-out shape as get_DataType, under its own DispId. The returned string
        /// and the possibly rewritten vKey are separate values.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027095)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_DataKey([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey);
        
        /// <summary>
        /// Shares its DispId with set_DataValue, so late-bound callers see the two as one string
        /// property indexed by vKey.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027094)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_DataValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey);
        
        /// <summary>
        /// Write side of the property read by get_DataValue. vKey is in/out but p1 is in-only, so
        /// the new value is never copied back to the caller.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027094)]
        void set_DataValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// The result is marshaled as IDispatch, so it is a late-bindable COM object, and a null
        /// pointer arrives as a null reference.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027093)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_DataReference([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey);
        
        /// <summary>
        /// Setter for the IDispatch property above; p1 is handed over as an IDispatch pointer, and
        /// the key is still copied back.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027093)]
        void set_DataReference([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object p1);
        
        /// <summary>
        /// Returns an interface pointer of this same type, so the caller can go on calling these
        /// members on the returned object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027092)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass get_Thread([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey);
        
        /// <summary>
        /// Stores an interface pointer under vKey. It shares its DispId with get_Thread, so the
        /// pair forms one indexed property of that type.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027092)]
        void set_Thread([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] StructuredDataClass p1);
        
        /// <summary>
        /// An ordinary method rather than a property accessor. It takes a string vPath, which is
        /// in/out like the keys, and returns an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809372)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass ThreadOfPath([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vPath);
        
        /// <summary>
        /// Has exactly the same signature as ThreadOfPath under a different DispId, so only the
        /// name or DispId tells a caller which one it gets.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809373)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass ThreadOfPathForNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vPath);
        
        /// <summary>
        /// Number-keyed counterpart of get_DataType. vKey is a short, so only values from -32768 to
        /// 32767 can be expressed.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027091)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_DataTypeOfNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey);
        
        /// <summary>
        /// Like get_DataKey but addressed by a short. The marshaler copies vKey back after the
        /// call, so the caller's counter may change.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027090)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_DataKeyOfNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey);
        
        /// <summary>
        /// Read half of a short-indexed string property whose write half, set_DataValueOfNumber,
        /// carries the same DispId.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027089)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_DataValueOfNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey);
        
        /// <summary>
        /// Writes p1 at the slot named by vKey. Only vKey is copied back; p1 is in-only.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027089)]
        void set_DataValueOfNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// Short-indexed IDispatch read, the numbered twin of get_DataReference.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027088)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_DataReferenceOfNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey);
        
        /// <summary>
        /// Shares its DispId with get_DataReferenceOfNumber; p1 crosses as an IDispatch pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027088)]
        void set_DataReferenceOfNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] object p1);
        
        /// <summary>
        /// Short-indexed read that returns an interface pointer of this type.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027087)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass get_ThreadOfNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey);
        
        /// <summary>
        /// Stores an interface pointer at the numbered slot and pairs with get_ThreadOfNumber
        /// through the shared DispId.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027087)]
        void set_ThreadOfNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] StructuredDataClass p1);
        
        /// <summary>
        /// Takes no key, so the returned interface pointer can only come from state held by the
        /// object itself.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027076)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass get_Parent();
        
        /// <summary>
        /// Unlike the other setters, p0 is passed by reference with In and Out. After the call, the
        /// caller's variable may refer to a different object than the one it passed.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027076)]
        void set_Parent([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref StructuredDataClass p0);
        
        /// <summary>
        /// vData is required, while vKey, vBefore and vAfter carry OptionalAttribute, so callers
        /// may leave them out. All four are in/out BSTRs.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809374)]
        void AddData([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vData, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vBefore, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vAfter);
        
        /// <summary>
        /// Takes the same optional trailing strings as AddData, but the required first argument is
        /// an IDispatch object passed by reference. The callee can therefore replace the caller's
        /// object variable.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809375)]
        void AddReference([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] ref object vData, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vBefore, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vAfter);
        
        /// <summary>
        /// All three string arguments are optional, so this can be called with none; it returns an
        /// interface pointer of this type.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809376)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass CreateThread([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vBefore, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vAfter);
        
        /// <summary>
        /// vPath is required and vKeyMode is optional. Both strings come back through in/out
        /// marshaling.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809377)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass CreateThreadOfPath([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vPath, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKeyMode);
        
        /// <summary>
        /// Takes two required keys and an optional mode and returns nothing. Its outcome is visible
        /// only through the object's later state or the rewritten arguments.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809378)]
        void SwapData([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey1, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey2, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vMode);
        
        /// <summary>
        /// Takes no arguments and returns a BSTR, so its result can come only from state kept by
        /// the object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809379)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string NextData();
        
        /// <summary>
        /// Same no-argument, BSTR-returning shape as NextData, under its own DispId.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809380)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string PreviousData();
        
        /// <summary>
        /// Another no-argument BSTR read whose result depends only on the object's own state.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809381)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string TopData();
        
        /// <summary>
        /// The return is marshaled as UnmanagedType.Struct, that is, a VARIANT. The managed result
        /// may therefore be a string, an array, a COM object or null, and callers must test its
        /// runtime type. vThisSDC is an optional in/out interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809382)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object AllTopData([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref StructuredDataClass vThisSDC);
        
        /// <summary>
        /// Same no-argument, BSTR-returning shape as TopData.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809383)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string BottomData();
        
        /// <summary>
        /// Takes a string key and returns nothing; vKey is in/out like the other keys.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809384)]
        void DeleteData([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey);
        
        /// <summary>
        /// Numbered form of DeleteData, addressed by a 16-bit short that is copied back after the
        /// call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809385)]
        void DeleteDataOfNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey);
        
        /// <summary>
        /// Property read with an optional delimiter, so it can be called with no argument at all.
        /// The result is a single BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027073)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_GetAllDataValue([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vDelimiter);
        
        /// <summary>
        /// Counterpart of get_GetAllDataValue with the same optional in/out delimiter.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1745027072)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_GetAllDataKey([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vDelimiter);
        
        /// <summary>
        /// The bool return has no MarshalAs, and on a COM interface that defaults to a 16-bit
        /// VARIANT_BOOL, where zero reads as false.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809386)]
        bool Exists([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey);
        
        /// <summary>
        /// Short-indexed form of Exists with the same VARIANT_BOOL return.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809387)]
        bool ExistsOfNo([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vKey);
        
        /// <summary>
        /// Existence test addressed by a string vPath rather than a key.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809388)]
        bool ExistsOfPath([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vPath);
        
        /// <summary>
        /// Same signature as ExistsOfPath and told apart from it only by name and DispId.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809389)]
        bool ExistsOfPathForNumber([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vPath);
        
        /// <summary>
        /// Takes any object by reference as IDispatch and returns nothing, so the callee may
        /// replace the caller's reference.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809390)]
        void Accept([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IDispatch)] ref object vObj);
        
        /// <summary>
        /// Takes no arguments and returns nothing, so its effect shows only in later calls on the
        /// same object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809391)]
        void Clear();
        
        /// <summary>
        /// Both interface arguments are optional and in/out, so either can be omitted, and either
        /// may refer to a different object after the call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809392)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass Clone([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref StructuredDataClass vThisSDC, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref StructuredDataClass vSDC);
        
        /// <summary>
        /// Takes the same optional pair as Clone, plus a required short vLevel placed ahead of them
        /// that must always be supplied.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809393)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass Clone2([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short vLevel, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref StructuredDataClass vThisSDC, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref StructuredDataClass vSDC);
        
        /// <summary>
        /// Takes an optional in/out vPath and returns a BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809394)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetPath([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vPath);
        
        /// <summary>
        /// Same shape as GetPath under a different DispId.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809395)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetPathOfKey([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vPath);
        
        /// <summary>
        /// Takes two optional in/out interface arguments and returns an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809396)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass DebugList([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref StructuredDataClass vThisSDC, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref StructuredDataClass vPrintSDC);
        
        /// <summary>
        /// The mode, type and compare strings are all optional, so Sort can be called with no
        /// arguments.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809397)]
        void Sort([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vMode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vType, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vCompareType);
        
        /// <summary>
        /// Unlike Sort, vMode and vKey are required here and only vCompareType is optional.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809398)]
        void SortEx([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vMode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.OptionalAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vCompareType);
        
        /// <summary>
        /// Parameterless method that returns an interface pointer of this type.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809399)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
        StructuredDataClass GetThreads();
        
        /// <summary>
        /// Returns a short, so the result shares the 16-bit range of the OfNumber members' vKey
        /// arguments and can be passed straight to them.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809400)]
        short GetNumberOfKey([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string vKey);
        
        /// <summary>
        /// Takes an interface pointer by reference, so the callee may swap the caller's variable
        /// for another object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809401)]
        void Visit([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref StructuredDataClass vObj);
    }
}
