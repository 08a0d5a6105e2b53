/*
 * Wraps a native COM control for managed callers as a runtime-callable wrapper. Each member is an
 * extern stub with no body, and the runtime forwards each call to the native object under the
 * DispId it carries. The class keeps no managed fields, so all state lives in the native object,
 * and any order of calls it needs is not enforced here. Callers reach the same members through the
 * _DWbocx and Wbocx interfaces and subscribe to notifications through _DWbocxEvents_Event. Window
 * and device-context handles cross the boundary as 32-bit ints.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace WBOCXLib
{
	/// <summary>
	/// ComImport makes the existing COM class behind the Guid the implementation, so constructing
	/// this type activates that coclass. ClassInterfaceType.None stops the runtime from generating
	/// a class interface, which leaves the implemented interfaces as the only COM-visible surfaces.
	/// ComSourceInterfaces ties the _DWbocxEvents source interface to the event interface.
	/// FLicensed routes creation through COM licensing, so creation can fail when no license is
	/// available.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None),
     ComSourceInterfaces(typeof(_DWbocxEvents)),
     Guid("55D94814-5664-4D04-9804-74DD038D4BA3"),
     TypeLibType(TypeLibTypeFlags.FCanCreate | TypeLibTypeFlags.FControl | TypeLibTypeFlags.FLicensed),
     ComImport]
	public class WbocxClass : _DWbocx, Wbocx, _DWbocxEvents_Event
	{
		/// <summary>
		/// DispId -552 is the standard automation id for a control's about box, so hosts that look
		/// up that id find this member. The other members use ids 1 through 90, each exactly once.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(-552)]
		public virtual extern void AboutBox();
		/// <summary>
		/// The void form returns nothing to check. AddExcludeHwndEx and AddExcludedHwndAndChildren
		/// take the same int handle but return an int from the native side.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(1)]
		public virtual extern void AddExcludeHwnd(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(84)]
		public virtual extern int AddExcludedHwndAndChildren(int hWnd);
		/// <summary>
		/// Declaration order does not follow DispId order, and dispatch calls are matched by id
		/// rather than by position. Members can be reordered freely, but changing or reusing an id
		/// breaks late-bound callers.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(66)]
		public virtual extern void ForceBackgrounds(bool toggle);
		/// <summary>
		/// The short index and the int handle are passed as two separate values.
		/// RemovePerWindowSkin takes only the handle.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(22)]
		public virtual extern short AddPerWindowSkin(short index, int hWnd);
		/// <summary>
		/// Paired by name with RemoveAdditionalThread, which also takes a handle and returns an
		/// int. Nothing in this class records which handles were added.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(28)]
		public virtual extern int AddAdditionalThread(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(43)]
		public virtual extern int AddExcludeHwndEx(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(44)]
		public virtual extern int AddIncludeListEx(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(64)]
		public virtual extern void EnableSpecialBackgroundSupport(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(67)]
		public virtual extern void UxThemeEmulation(bool toggle);
		/// <summary>
		/// SkinAllThreadsOff is the matching call with the same empty signature. The wrapper holds
		/// no flag saying which of the two was last called.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(68)]
		public virtual extern void SkinAllThreads();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(76)]
		public virtual extern void SkinAllThreadsOff();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(89)]
		public virtual extern int RemoveAdditionalThread(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(81)]
		public virtual extern int PreventFontOverride(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(2)]
		public virtual extern void AddIncludeList(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(3)]
		public virtual extern void DebugMode(bool Value);
		/// <summary>
		/// The percent argument is a plain int with no range check on the managed side, so any
		/// value, including zero or a negative one, reaches the native object unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(65)]
		public virtual extern void EnableMenuExpansion(int percent);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(4)]
		public virtual extern void DetachWindow(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(5)]
		public virtual extern void DoMessageBox(bool Value);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(6)]
		public virtual extern void DoWindow(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(70)]
		public virtual extern void ForceSystemColours(bool Value);
		/// <summary>
		/// Only this getter and GetFontForObjectEx take a short state alongside the int type.
		/// GetFontForObject takes the type alone.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(86)]
		public virtual extern int GetColourForObject(int type, short state);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(85)]
		public virtual extern int GetFontForObject(int type);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(87)]
		public virtual extern int GetFontForObjectEx(int type, short state);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(88)]
		public virtual extern int GetWindowRectValue(int hWnd, int index);
		/// <summary>
		/// Unlike GetRealWindowRect, this form returns an int from the native side. In both, r is
		/// passed by reference, so the callee can write back into the caller's variable.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(46)]
		public virtual extern int GetRealWindowRectEx(int hWnd, ref int r);
		/// <summary>
		/// This is an instance member routed by DispId 78, separate from any platform function of
		/// the same name.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(78)]
		public virtual extern int GetWindowRect(int h, ref int r);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(40)]
		public virtual extern int GetSysColor(short nIndex);
		/// <summary>
		/// Returns a bool, marshalled for COM as a VARIANT_BOOL. UndoWB is the call with the
		/// opposite name, and it returns nothing.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(7)]
		public virtual extern bool InitWB();
		/// <summary>
		/// The filename is marshalled as a BSTR. The short result comes straight from the native
		/// method.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(8)]
		public virtual extern short LoadUIS([MarshalAs(UnmanagedType.BStr)] string filename);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(9)]
		public virtual extern void RefreshWindow(int hWnd);
		/// <summary>
		/// ReloadUISEx takes no arguments either but returns an int, so callers that need a result
		/// use that form instead.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(10)]
		public virtual extern void ReloadUIS();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(11)]
		public virtual extern void RemoveExcludeHwnd(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(23)]
		public virtual extern int RemovePerWindowSkin(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(83)]
		public virtual extern int RemoveDialogLayout(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(12)]
		public virtual extern void RemoveIncludeList(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(13)]
		public virtual extern void SetIncludeorExcludeMode(short mode);
		/// <summary>
		/// SetRootPath takes a short mode, while SetRootPathStr takes the path itself as a BSTR.
		/// They are separate dispatch members, not overloads resolved by the runtime.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(14)]
		public virtual extern void SetRootPath(short mode);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(15)]
		public virtual extern void SetRootPathStr([MarshalAs(UnmanagedType.BStr)] string Path);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(16)]
		public virtual extern void UndoWB();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(17)]
		public virtual extern void GetRealWindowRect(int hWnd, ref int r);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(18)]
		public virtual extern void SetWbHelp2Loc([MarshalAs(UnmanagedType.BStr)] string location);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(19)]
		public virtual extern void SetMenuSkinProp(bool on);
		/// <summary>
		/// LoadSecondarySkin2 has the identical signature under DispId 36, so the id alone decides
		/// which native routine runs.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(20)]
		public virtual extern short LoadSecondarySkin([MarshalAs(UnmanagedType.BStr)] string Skinname, short index);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(36)]
		public virtual extern short LoadSecondarySkin2([MarshalAs(UnmanagedType.BStr)] string Skinname, short index);
		/// <summary>
		/// Takes a short index of the same type that the two loaders accept. The wrapper does not
		/// check that the index was loaded first.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(21)]
		public virtual extern short DestroySecondarySkin(short index);
		/// <summary>
		/// StartSkinning and StopSkinning each return an int, and their call order is left to the
		/// caller because the class keeps no running flag.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(41)]
		public virtual extern int StartSkinning();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(42)]
		public virtual extern int ReloadUISEx();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(47)]
		public virtual extern int StopSkinning();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(24)]
		public virtual extern void ExcludeExplorerBack(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(45)]
		public virtual extern int ExcludeExplorerBackEx(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(25)]
		public virtual extern void SetDllHandle(int handle);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(31)]
		public virtual extern void ShowPreview([MarshalAs(UnmanagedType.BStr)] string Skinname);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(27)]
		public virtual extern void EnableBansheeFix(bool setting);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(26)]
		public virtual extern void SetStretchMode(bool mode);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(30)]
		public virtual extern void EnableStatusSkin();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(74)]
		public virtual extern void StrictThreadManagement(bool toggle);
		/// <summary>
		/// QueryRollState returns a bool, while SetWindowRollState takes a short state. A value
		/// read here cannot be passed back unchanged; it must first be converted to short.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(32)]
		public virtual extern bool QueryRollState(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(33)]
		public virtual extern void SetWindowRollState(int hWnd, short state);
		/// <summary>
		/// The same read-as-bool and write-as-short split applies to the AOT pair, as with the
		/// roll-state pair above.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(34)]
		public virtual extern bool QueryAOTState(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(35)]
		public virtual extern void SetAOTState(int hWnd, short state);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(49)]
		public virtual extern void SetFocusMode(bool mode);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(50)]
		public virtual extern void SetToolWindowMode(bool mode);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(69)]
		public virtual extern int SetWindowTheme(int hWnd, int themehandle);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(63)]
		public virtual extern void SetColourMode(bool mode);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(37)]
		public virtual extern void DisableWB2Features(short mode);
		/// <summary>
		/// Routed by DispId 71 to the control, not to the platform function of the same name. All
		/// three arguments pass through as ints.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(71)]
		public virtual extern int AnimateWindow(int m_hWnd, int dwTime, int flags);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(82)]
		public virtual extern int SetDialogLayout(int hWnd, [MarshalAs(UnmanagedType.BStr)] string LayoutName);
		/// <summary>
		/// The rectangle is a single int passed by reference. The Safe form under DispId 55 takes
		/// left, top, right and bottom by value, so no caller variable can be written back.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(48)]
		public virtual extern int DrawSkinnedItemEx(int index, ref int rect, short imgNo, short item, int hdc, int hdc2);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(79)]
		public virtual extern int SetAbsoluteRect(int h, ref int r);
		/// <summary>
		/// Takes state as an int and the four edges by value, whereas DrawWindowFrame takes a short
		/// state and one int by reference. A state above 32767 fits here but not in the other form.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(56)]
		public virtual extern void DrawWindowFrameSafe(int hwndtoclone, int winstyleofwindow, int exstyleofwindow, int state, int left, int top, int right, int bottom, int hdc);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(55)]
		public virtual extern int DrawSkinnedItemExSafe(int index, int left, int top, int right, int bottom, short imgNo, short item, int hdc, int hdc2);
		/// <summary>
		/// The bool result is marshalled as a VARIANT_BOOL. The same ref rect caveat as
		/// DrawSkinnedItemEx applies.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(38)]
		public virtual extern bool DrawSkinnedItem(ref int rect, short imgNo, short item, int hdc, int hdc2);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(60)]
		public virtual extern bool DrawThemePart(int handle, int x, int y, int width, int height, int frame, int DC, [MarshalAs(UnmanagedType.BStr)] string Caption);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(39)]
		public virtual extern void DrawWindowFrame(int hwndtoclone, int winstyleofwindow, int exstyleofwindow, short state, ref int rect, int hdc);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(61)]
		public virtual extern void PreviewSkinToDC([MarshalAs(UnmanagedType.BStr)] string skin, int DC, int width, int height);
		/// <summary>
		/// Each of the four components is a separate short, and none is clamped on the managed
		/// side.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(53)]
		public virtual extern void SetColourValues(short blend, short red, short green, short blue);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(29)]
		public virtual extern int SupportMultiThread();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(77)]
		public virtual extern int SetVersionExpected(int version);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(75)]
		public virtual extern void SkinMenuBarsWithoutCaptions();
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(62)]
		public virtual extern void UseToolbarBackground(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(73)]
		public virtual extern void SetWB4FileDirectory([MarshalAs(UnmanagedType.BStr)] string Path);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(80)]
		public virtual extern int SetSkinningMode(int mode);
		/// <summary>
		/// The only floating-point parameter in the class. It is passed as a 4-byte float.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(51)]
		public virtual extern void SetGamma(float gamma);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(72)]
		public virtual extern int ToggleRegionMode(bool mode);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(54)]
		public virtual extern void PreventBackgroundSkinning(int hWnd);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(57)]
		public virtual extern void SetUnicode(bool unicode);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(52)]
		public virtual extern void EnableColouring(bool mode);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(90)]
		public virtual extern int SetSpecialFrameMode(int hWnd, bool mode);
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(59)]
		public virtual extern void CloseThemeHandle(int handle);
		/// <summary>
		/// The returned int is a value the caller must keep, since this class stores nothing.
		/// CloseThemeHandle is the member that takes a handle back, and DrawThemePart also takes an
		/// int handle as its first argument.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(58)]
		public virtual extern int GetThemeHandle([MarshalAs(UnmanagedType.BStr)] string sectionName);
	}
}
