namespace eDocArrangeDll {
    
    
    /// <summary>
    /// The coclass interface of _StructuredDataClass: it carries the same GUID, and `new` on it
    /// creates StructuredDataClassClass through COM.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("8EF22F4E-8387-4506-88E8-A490B663791C")]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(StructuredDataClassClass))]
    public interface StructuredDataClass : _StructuredDataClass {
    }
    
    /// <summary>
    /// The component's log writer, typed for MessageControlClass___v0.RefLogOutClass; no member of
    /// it is called through these declarations.
    /// </summary>
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface LogOutClass {
    }
    
    /// <summary>
    /// The kinds of output control that MessageControlClass___v0.RegisterControl accepts.
    /// </summary>
    public enum enumMessageControlClassControlName {
        StructuredData,
    }
}
