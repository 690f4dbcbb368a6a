namespace eDocArrangeDll
{
    /// <summary>
    /// The events of MessageControlClass. The add and remove methods take the place of event
    /// declarations, as __MessageControlClass_EventProvider implements them.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public interface __MessageControlClass_Event
    {
        void add_eProgressStart(__MessageControlClass_eProgressStartEventHandler newDelegate);
        void remove_eProgressStart(__MessageControlClass_eProgressStartEventHandler oldDelegate);
        void add_eProgressNext(__MessageControlClass_eProgressNextEventHandler newDelegate);
        void remove_eProgressNext(__MessageControlClass_eProgressNextEventHandler oldDelegate);
        void add_eMessageOut(__MessageControlClass_eMessageOutEventHandler newDelegate);
        void remove_eMessageOut(__MessageControlClass_eMessageOutEventHandler oldDelegate);
    }

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void __MessageControlClass_eProgressStartEventHandler(ref string vName, ref int vMaxCount);

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void __MessageControlClass_eProgressNextEventHandler(ref string vName);

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void __MessageControlClass_eMessageOutEventHandler(ref string vMessage, ref string vName, ref string vStatus);

    /// <summary>
    /// The sink that __MessageControlClass_EventProvider advises on the connection point: it holds
    /// the cookie that Unadvise needs and the one handler it was made for.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    internal sealed class __MessageControlClass_SinkHelper
    {
        public int m_dwCookie;
        public __MessageControlClass_eProgressStartEventHandler m_eProgressStartDelegate;
        public __MessageControlClass_eProgressNextEventHandler m_eProgressNextDelegate;
        public __MessageControlClass_eMessageOutEventHandler m_eMessageOutDelegate;
    }
}
