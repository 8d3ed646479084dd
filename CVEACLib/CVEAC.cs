namespace CVEACLib
{
    /// <summary>
    /// The coclass interface of the capture control: its dispinterface and its event interface.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.GuidAttribute("1399F990-829D-4A0E-AC53-ED6678EE1D3B")]
    [System.Runtime.InteropServices.CoClassAttribute(typeof(CVEACClass))]
    public interface CVEAC : _DCVEAC, _DCVEACEvents_Event
    {
    }

    /// <summary>
    /// The control's event dispinterface; the control declares no events.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.GuidAttribute("0E184C4B-CB6A-4058-9438-054A2E9CE81C")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4112)))]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(((short)(2)))]
    public interface _DCVEACEvents
    {
    }

    /// <summary>
    /// The managed event interface of _DCVEACEvents; empty like the dispinterface.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    [System.Runtime.InteropServices.ComEventInterface(typeof(_DCVEACEvents), typeof(_DCVEACEvents_EventProvider))]
    public interface _DCVEACEvents_Event
    {
    }
}
