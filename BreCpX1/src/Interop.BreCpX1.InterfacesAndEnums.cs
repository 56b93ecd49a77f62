#pragma warning disable 1591

namespace BreCpX1 {
    
    
    /// <summary>
    /// IBreCpX has no InterfaceTypeAttribute, so the runtime treats it as dual. Early-bound calls
    /// go through vtable slots in declaration order, and late-bound calls use the DispIds.
    /// Reordering, inserting or removing members therefore changes which component entry point a
    /// call reaches.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("BBB16D41-1935-46F9-AB7D-F9BF0FA54B44")]
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4160)))]
    public interface IBreCpX {
        
        /// <summary>
        /// Takes no arguments, and the int comes straight from the component with no caching or
        /// checking on the managed side. WarningCount and CaveatCount below have the same shape
        /// under DispIds 2 and 3.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        int ErrorCount();
        
        /// <summary>
        /// Has the same shape as ErrorCount; only DispId 2 and its vtable position tell the two
        /// apart, so neither may change independently of the component.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        int WarningCount();
        
        /// <summary>
        /// The third parameterless count method, under DispId 3.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        int CaveatCount();
        
        /// <summary>
        /// Passes n in by value and receives the result as a BSTR, which the marshaler copies into
        /// a managed string. Any limits on n are enforced inside the component, not here.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string ErrorString([System.Runtime.InteropServices.InAttribute()] int n);
        
        /// <summary>
        /// Uses the same index-in, BSTR-out pattern as ErrorString under DispId 5.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string WarningString([System.Runtime.InteropServices.InAttribute()] int n);
        
        /// <summary>
        /// Uses the same pattern again under DispId 6; the three string methods follow the three
        /// count methods in the same order, DispIds 4 to 6 after 1 to 3.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string CaveatString([System.Runtime.InteropServices.InAttribute()] int n);
        
        /// <summary>
        /// Takes and returns nothing. Because PreserveSig is not set, a failing HRESULT from the
        /// component is raised as a managed exception instead of being returned.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        void showLicense();
        
        /// <summary>
        /// Returns bool with no MarshalAs, so the default COM interop conversion for bool applies
        /// to the returned value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        bool Authorize();
        
        /// <summary>
        /// Uses DispId 38; DispIds need not be contiguous.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(38)]
        void Click();
        
        /// <summary>
        /// get_Font, let_Font and set_Font share DispId -512 and are marked SpecialName. This makes
        /// them the get, put and put-by-reference accessors of one Font property rather than three
        /// separate methods. The font travels as an IFontDisp interface pointer, and ComAliasName
        /// only records the stdole type name.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(-512)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")]
        stdole.IFontDisp get_Font();
        
        /// <summary>
        /// let_Font passes the IFontDisp by value and marshals it inbound only.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(-512)]
        void let_Font([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")] stdole.IFontDisp Value);
        
        /// <summary>
        /// set_Font passes the IFontDisp by reference, but InAttribute limits marshaling to the
        /// inbound direction, so a pointer the component assigns is not copied back into Value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(-512)]
        void set_Font([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.IFontDisp")] ref stdole.IFontDisp Value);
        
        /// <summary>
        /// Takes no arguments and returns an int. DispIds 47, 48, 49, 52 and 53 form a run of
        /// parameterless members below.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(47)]
        int DrawTextBiDiModeFlagsReadingOnly();
        
        /// <summary>
        /// Is parameterless and void, so the only visible results are effects inside the component
        /// or a raised exception.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(48)]
        void InitiateAction();
        
        /// <summary>
        /// IsRightToLeft, UseRightToLeftReading and UseRightToLeftScrollBar each return a bool with
        /// no input, under DispIds 49, 52 and 53.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(49)]
        bool IsRightToLeft();
        
        /// <summary>
        /// DispId order and declaration order differ here (52 comes before the 46 and 51 below);
        /// vtable slots follow declaration order only.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(52)]
        bool UseRightToLeftReading();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(53)]
        bool UseRightToLeftScrollBar();
        
        /// <summary>
        /// Returns an int directly; the lower DispId 46 matters only for late-bound calls.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(46)]
        int getDeveloperKey();
        
        /// <summary>
        /// Marshals the managed string inbound as a BSTR; the caller's string is not changed by the
        /// call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(51)]
        void setDeveloperPassword([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string password);
    }
    
    /// <summary>
    /// IBreCpXEvents is the outgoing interface: the component calls it on each advised sink, and
    /// IBreCpXEvents_SinkHelper implements it. Init in the event provider looks up the connection
    /// point by this same GUID, so the two values must stay equal.
    /// </summary>
    [System.Runtime.InteropServices.InterfaceTypeAttribute(((short)(2)))]
    [System.Runtime.InteropServices.GuidAttribute("0B952CA9-5F1B-441E-85BA-95FB03B88B64")]
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(4096)))]
    public interface IBreCpXEvents {
        
        /// <summary>
        /// PreserveSig on this and every event method below means the signature is taken exactly as
        /// written, with no HRESULT mapped to exceptions. The sink forwards OnError to
        /// m_OnErrorDelegate.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        void OnError();
        
        /// <summary>
        /// The sink forwards OnWarning to m_OnWarningDelegate when that field is set.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        void OnWarning();
        
        /// <summary>
        /// The sink forwards OnCaveat to m_OnCaveatDelegate.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        void OnCaveat();
        
        /// <summary>
        /// OnValidated and OnInvalidated are separate callbacks with separate delegate fields in
        /// the sink.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        void OnValidated();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        void OnInvalidated();
        
        /// <summary>
        /// The sink forwards OnAccessDenied to m_OnAccessDeniedDelegate.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        void OnAccessDenied();
        
        /// <summary>
        /// The sink forwards OnLicenseCheck to m_OnLicenseCheckDelegate.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        void OnLicenseCheck();
        
        /// <summary>
        /// The sink forwards OnAuthorized to m_OnAuthorizedDelegate.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        void OnAuthorized();
        
        /// <summary>
        /// OnClick is the last parameterless event, at DispId 9.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        void OnClick();
        
        /// <summary>
        /// OnKeyPress uses DispId 16 and is the only event with an argument. Key is In and Out by
        /// reference, so a value a handler writes back is returned to the component.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        void OnKeyPress([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short Key);
    }
    
    /// <summary>TxDragMode</summary>
    [System.Runtime.InteropServices.GuidAttribute("FE0FEFD3-D060-4756-B02D-9758088B90D1")]
    public enum TxDragMode {
        
        /// <summary>0</summary>
        dmManual,
        
        /// <summary>1</summary>
        dmAutomatic,
    }
    
    /// <summary>TxMouseButton</summary>
    [System.Runtime.InteropServices.GuidAttribute("6F0355B7-0F57-44A2-AED4-869C6DE0EDC6")]
    public enum TxMouseButton {
        
        /// <summary>0</summary>
        mbLeft,
        
        /// <summary>1</summary>
        mbRight,
        
        /// <summary>2</summary>
        mbMiddle,
    }
    
    /// <summary>TxtCpMethod</summary>
    [System.Runtime.InteropServices.GuidAttribute("860A3F1A-F9B2-4BD9-A2F1-1E5D9283148D")]
    public enum TxtCpMethod {
        
        /// <summary>0</summary>
        CpStandard,
        
        /// <summary>1</summary>
        CpDirectional,
    }
    
    /// <summary>IBreCpXEvents_OnErrorEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnErrorEventHandler();
    
    /// <summary>IBreCpXEvents_OnWarningEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnWarningEventHandler();
    
    /// <summary>IBreCpXEvents_OnCaveatEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnCaveatEventHandler();
    
    /// <summary>IBreCpXEvents_OnValidatedEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnValidatedEventHandler();
    
    /// <summary>IBreCpXEvents_OnInvalidatedEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnInvalidatedEventHandler();
    
    /// <summary>IBreCpXEvents_OnAccessDeniedEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnAccessDeniedEventHandler();
    
    /// <summary>IBreCpXEvents_OnLicenseCheckEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnLicenseCheckEventHandler();
    
    /// <summary>IBreCpXEvents_OnAuthorizedEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnAuthorizedEventHandler();
    
    /// <summary>IBreCpXEvents_OnClickEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnClickEventHandler();
    
    /// <summary>IBreCpXEvents_OnKeyPressEventHandler</summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void IBreCpXEvents_OnKeyPressEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref short Key);
}
#pragma warning restore 1591
