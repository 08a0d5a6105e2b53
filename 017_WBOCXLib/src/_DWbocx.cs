/*
 * Declares the dispatch interface through which managed code calls an external COM component, with
 * no managed implementation or state of its own. Every member maps to one dispatch id, so a call
 * is packed into arguments and sent to the component, whose own state decides what each call does.
 * Callers hand it window handles, device-context handles, paths and names as plain integers and
 * strings, and get back status-like numbers or flags whose meaning is set by the component.
 */
namespace WBOCXLib
{
    using System;
    using System.Runtime.InteropServices;


    /// <summary>
    /// ComImport with this Guid binds the interface to an already registered COM interface instead
    /// of defining a new one. InterfaceIsIDispatch makes every call go through IDispatch::Invoke,
    /// so the DispId on each member, not its position here, selects the method. Reordering members
    /// is harmless, but changing an id sends calls to a different method. FHidden only hides the
    /// interface from type browsers.
    /// </summary>
    [ComImport, Guid("AB8D6519-8A8E-4C23-8368-5CF696F0217F"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
    public interface _DWbocx
    {
        /// <summary>
        /// Window handles cross as 32-bit int values, and the component receives exactly the number
        /// passed.
        /// </summary>
        [DispId(1)]
        void AddExcludeHwnd([In] int hWnd);
        [DispId(2)]
        void AddIncludeList([In] int hWnd);
        /// <summary>
        /// Over IDispatch a managed bool is marshaled by default as VARIANT_BOOL, so true arrives
        /// as -1 and false as 0.
        /// </summary>
        [DispId(3)]
        void DebugMode([In] bool Value);
        [DispId(4)]
        void DetachWindow([In] int hWnd);
        [DispId(5)]
        void DoMessageBox([In] bool Value);
        [DispId(6)]
        void DoWindow([In] int hWnd);
        [DispId(7)]
        bool InitWB();
        /// <summary>
        /// The managed string is converted to a BSTR for the call, and a null string arrives as a
        /// null BSTR. The short result comes back as a 16-bit value, so callers must compare it
        /// within the short range.
        /// </summary>
        [DispId(8)]
        short LoadUIS([In, MarshalAs(UnmanagedType.BStr)] string filename);
        [DispId(9)]
        void RefreshWindow([In] int hWnd);
        [DispId(10)]
        void ReloadUIS();
        [DispId(11)]
        void RemoveExcludeHwnd([In] int hWnd);
        [DispId(12)]
        void RemoveIncludeList([In] int hWnd);
        [DispId(13)]
        void SetIncludeorExcludeMode([In] short mode);
        [DispId(14)]
        void SetRootPath([In] short mode);
        [DispId(15)]
        void SetRootPathStr([In, MarshalAs(UnmanagedType.BStr)] string Path);
        [DispId(0x10)]
        void UndoWB();
        /// <summary>
        /// With [In, Out] ref int, the variable's current value goes to the component and whatever
        /// the component stores there is copied back into the same variable after the call.
        /// </summary>
        [DispId(0x11)]
        void GetRealWindowRect([In] int hWnd, [In, Out] ref int r);
        [DispId(0x12)]
        void SetWbHelp2Loc([In, MarshalAs(UnmanagedType.BStr)] string location);
        [DispId(0x13)]
        void SetMenuSkinProp([In] bool on);
        /// <summary>
        /// Ids are written here in a mix of decimal and hexadecimal, yet they run from 1 to 90
        /// without gaps. For example, 20 sits between 0x13, which is 19, and 0x15, which is 21. A
        /// new member needs an id the component itself exposes.
        /// </summary>
        [DispId(20)]
        short LoadSecondarySkin([In, MarshalAs(UnmanagedType.BStr)] string Skinname, [In] short index);
        [DispId(0x15)]
        short DestroySecondarySkin([In] short index);
        [DispId(0x16)]
        short AddPerWindowSkin([In] short index, [In] int hWnd);
        [DispId(0x17)]
        int RemovePerWindowSkin([In] int hWnd);
        [DispId(0x18)]
        void ExcludeExplorerBack([In] int hWnd);
        [DispId(0x19)]
        void SetDllHandle([In] int handle);
        [DispId(0x1a)]
        void SetStretchMode([In] bool mode);
        [DispId(0x1b)]
        void EnableBansheeFix([In] bool setting);
        [DispId(0x1c)]
        int AddAdditionalThread([In] int hWnd);
        [DispId(0x1d)]
        int SupportMultiThread();
        [DispId(30)]
        void EnableStatusSkin();
        [DispId(0x1f)]
        void ShowPreview([MarshalAs(UnmanagedType.BStr), In] string Skinname);
        [DispId(0x20)]
        bool QueryRollState([In] int hWnd);
        [DispId(0x21)]
        void SetWindowRollState([In] int hWnd, [In] short state);
        [DispId(0x22)]
        bool QueryAOTState([In] int hWnd);
        [DispId(0x23)]
        void SetAOTState([In] int hWnd, [In] short state);
        [DispId(0x24)]
        short LoadSecondarySkin2([MarshalAs(UnmanagedType.BStr), In] string Skinname, [In] short index);
        [DispId(0x25)]
        void DisableWB2Features([In] short mode);
        /// <summary>
        /// The rectangle travels as a single by-reference int, the same way as in
        /// GetRealWindowRect, so only that one value is passed and returned.
        /// </summary>
        [DispId(0x26)]
        bool DrawSkinnedItem([In, Out] ref int rect, [In] short imgNo, [In] short item, [In] int hdc, [In] int hdc2);
        [DispId(0x27)]
        void DrawWindowFrame([In] int hwndtoclone, [In] int winstyleofwindow, [In] int exstyleofwindow, [In] short state, [In, Out] ref int rect, [In] int hdc);
        [DispId(40)]
        int GetSysColor([In] short nIndex);
        [DispId(0x29)]
        int StartSkinning();
        [DispId(0x2a)]
        int ReloadUISEx();
        [DispId(0x2b)]
        int AddExcludeHwndEx([In] int hWnd);
        [DispId(0x2c)]
        int AddIncludeListEx([In] int hWnd);
        [DispId(0x2d)]
        int ExcludeExplorerBackEx([In] int hWnd);
        [DispId(0x2e)]
        int GetRealWindowRectEx([In] int hWnd, [In, Out] ref int r);
        [DispId(0x2f)]
        int StopSkinning();
        [DispId(0x30)]
        int DrawSkinnedItemEx([In] int index, [In, Out] ref int rect, [In] short imgNo, [In] short item, [In] int hdc, [In] int hdc2);
        [DispId(0x31)]
        void SetFocusMode([In] bool mode);
        [DispId(50)]
        void SetToolWindowMode([In] bool mode);
        /// <summary>
        /// The gamma value is passed as a 4-byte float, so a double must be narrowed to float
        /// before the call.
        /// </summary>
        [DispId(0x33)]
        void SetGamma([In] float gamma);
        [DispId(0x34)]
        void EnableColouring([In] bool mode);
        [DispId(0x35)]
        void SetColourValues([In] short blend, [In] short red, [In] short green, [In] short blue);
        [DispId(0x36)]
        void PreventBackgroundSkinning([In] int hWnd);
        /// <summary>
        /// Unlike DrawSkinnedItemEx, this variant passes left, top, right and bottom by value, so
        /// nothing is written back to the caller.
        /// </summary>
        [DispId(0x37)]
        int DrawSkinnedItemExSafe([In] int index, [In] int left, [In] int top, [In] int right, [In] int bottom, [In] short imgNo, [In] short item, [In] int hdc, [In] int hdc2);
        /// <summary>
        /// Here the state is an int, while DrawWindowFrame at id 0x27 takes a short, so values
        /// above 32767 only fit this variant.
        /// </summary>
        [DispId(0x38)]
        void DrawWindowFrameSafe([In] int hwndtoclone, [In] int winstyleofwindow, [In] int exstyleofwindow, [In] int state, [In] int left, [In] int top, [In] int right, [In] int bottom, [In] int hdc);
        [DispId(0x39)]
        void SetUnicode([In] bool unicode);
        [DispId(0x3a)]
        int GetThemeHandle([In, MarshalAs(UnmanagedType.BStr)] string sectionName);
        [DispId(0x3b)]
        void CloseThemeHandle([In] int handle);
        [DispId(60)]
        bool DrawThemePart([In] int handle, [In] int x, [In] int y, [In] int width, [In] int height, [In] int frame, [In] int DC, [In, MarshalAs(UnmanagedType.BStr)] string Caption);
        [DispId(0x3d)]
        void PreviewSkinToDC([In, MarshalAs(UnmanagedType.BStr)] string skin, [In] int DC, [In] int width, [In] int height);
        [DispId(0x3e)]
        void UseToolbarBackground([In] int hWnd);
        [DispId(0x3f)]
        void SetColourMode([In] bool mode);
        [DispId(0x40)]
        void EnableSpecialBackgroundSupport([In] int hWnd);
        [DispId(0x41)]
        void EnableMenuExpansion([In] int percent);
        [DispId(0x42)]
        void ForceBackgrounds([In] bool toggle);
        [DispId(0x43)]
        void UxThemeEmulation([In] bool toggle);
        [DispId(0x44)]
        void SkinAllThreads();
        [DispId(0x45)]
        int SetWindowTheme([In] int hWnd, [In] int themehandle);
        [DispId(0x46)]
        void ForceSystemColours([In] bool Value);
        [DispId(0x47)]
        int AnimateWindow([In] int m_hWnd, [In] int dwTime, [In] int flags);
        [DispId(0x48)]
        int ToggleRegionMode([In] bool mode);
        [DispId(0x49)]
        void SetWB4FileDirectory([MarshalAs(UnmanagedType.BStr), In] string Path);
        [DispId(0x4a)]
        void StrictThreadManagement([In] bool toggle);
        [DispId(0x4b)]
        void SkinMenuBarsWithoutCaptions();
        [DispId(0x4c)]
        void SkinAllThreadsOff();
        [DispId(0x4d)]
        int SetVersionExpected([In] int version);
        /// <summary>
        /// The name matches the Win32 GetWindowRect function, but the call goes to dispatch id 0x4e
        /// on the component and not to the Windows API.
        /// </summary>
        [DispId(0x4e)]
        int GetWindowRect([In] int h, [In, Out] ref int r);
        [DispId(0x4f)]
        int SetAbsoluteRect([In] int h, [In, Out] ref int r);
        [DispId(80)]
        int SetSkinningMode([In] int mode);
        [DispId(0x51)]
        int PreventFontOverride([In] int hWnd);
        [DispId(0x52)]
        int SetDialogLayout([In] int hWnd, [In, MarshalAs(UnmanagedType.BStr)] string LayoutName);
        [DispId(0x53)]
        int RemoveDialogLayout([In] int hWnd);
        [DispId(0x54)]
        int AddExcludedHwndAndChildren([In] int hWnd);
        [DispId(0x55)]
        int GetFontForObject([In] int type);
        [DispId(0x56)]
        int GetColourForObject([In] int type, [In] short state);
        [DispId(0x57)]
        int GetFontForObjectEx([In] int type, [In] short state);
        [DispId(0x58)]
        int GetWindowRectValue([In] int hWnd, [In] int index);
        [DispId(0x59)]
        int RemoveAdditionalThread([In] int hWnd);
        [DispId(90)]
        int SetSpecialFrameMode([In] int hWnd, [In] bool mode);
        /// <summary>
        /// -552 is the standard DISPID_ABOUTBOX id, which COM controls use for their About dialog,
        /// so hosts that recognise that id can call this member.
        /// </summary>
        [DispId(-552)]
        void AboutBox();
    }
}
