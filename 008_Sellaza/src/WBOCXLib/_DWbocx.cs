#pragma warning disable 1591

namespace WBOCXLib
{
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// ComImport tells the runtime to supply every member by forwarding to the COM object, and Guid
    /// fixes the interface identity the runtime uses for this type. TypeIdentifier, together with
    /// that GUID, lets the CLR treat this type as equivalent to another assembly's copy with the
    /// same identity, so one object can be shared between assemblies that each declare it.
    /// InterfaceIsIDispatch makes every call late-bound, so the order of members here does not
    /// matter. Each DispId must still match the control's own numbering: renumbering one sends
    /// calls to a different member or makes Invoke fail with an exception.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifierAttribute()]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.GuidAttribute("AB8D6519-8A8E-4C23-8368-5CF696F0217F")]
    [System.Runtime.InteropServices.ComImportAttribute()]
    public interface _DWbocx {
        
        /// <summary>
        /// Dispatch ID: -518
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-518)]
        string Caption {
            // Reading the property calls Invoke with DISPATCH_PROPERTYGET and DISPID -518, which
            // is the OLE stock caption ID. The control returns a BSTR in the result VARIANT. The
            // marshaler turns it into a managed string and frees the BSTR, so callers never
            // release anything. This accessor-level DispId repeats the one on the property and
            // must stay equal to it. InternalCall records that the runtime, not managed code,
            // provides the body.
            [System.Runtime.InteropServices.DispId(-518)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // A write uses DISPATCH_PROPERTYPUT with one argument, named DISPID_PROPERTYPUT. The
            // managed string crosses as a VT_BSTR that the marshaler allocates for the call, so
            // the control receives a copy and not the managed string object. For example, Caption
            // = "Main" becomes Invoke(-518, PROPERTYPUT, [VT_BSTR "Main"]). If the control reports
            // a failure through Invoke, it reaches the caller as an exception, not a return value.
            [System.Runtime.InteropServices.DispId(-518)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: -520
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-520)]
        short Appearance {
            // DISPID -520 is the OLE stock appearance ID. The value is declared as short, so it
            // travels as a 16-bit VT_I2 in the result VARIANT and fits in -32768..32767. This
            // declaration does not define what each number means; the control does.
            [System.Runtime.InteropServices.DispId(-520)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // The short is placed in a VT_I2 VARIANT for the put call. Which values the control
            // accepts is not stated by this declaration. A value the control rejects through
            // Invoke surfaces as an exception at the assignment.
            [System.Runtime.InteropServices.DispId(-520)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: -501
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-501)]
        uint BackColor {
            // DISPID -501 is the OLE stock back-colour ID, and its value is the OLE_COLOR layout
            // held as 32 raw bits in a uint (VT_UI4). For a plain RGB value the low byte is red,
            // the next is green and the third is blue. So 0x000000FF is pure red and 0x00FF0000 is
            // pure blue. To turn it into a System.Drawing.Color, cast to int first, because
            // ColorTranslator.FromOle takes an int: ColorTranslator.FromOle((int)BackColor).
            [System.Runtime.InteropServices.DispId(-501)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // The write is a VT_UI4 argument to a property put. ColorTranslator.ToOle returns an
            // int, and an unchecked cast to uint keeps the same bits. For example, Color.Red gives
            // 255, which is sent as 255u. A value with the high bit set is a system-colour
            // reference rather than RGB. In a checked context, casting that negative int throws,
            // so the cast must be unchecked.
            [System.Runtime.InteropServices.DispId(-501)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: -504
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-504)]
        short BorderStyle {
            // DISPID -504 is the OLE stock border-style ID. Like Appearance, the value crosses as
            // a 16-bit VT_I2, and the meaning of each number belongs to the control, not to this
            // declaration.
            [System.Runtime.InteropServices.DispId(-504)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // The short goes out as a VT_I2 property put under DISPID -504. The accessor DispId
            // must stay equal to the property's attribute, or reads and writes would reach
            // different members.
            [System.Runtime.InteropServices.DispId(-504)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: -514
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-514)]
        bool Enabled {
            // DISPID -514 is the OLE stock enabled ID. The bool comes back as VT_BOOL, whose
            // VARIANT_BOOL form uses -1 for true and 0 for false. The marshaler maps these to true
            // and false, so managed callers never see the raw -1.
            [System.Runtime.InteropServices.DispId(-514)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // The write sends a VT_BOOL. Passing true puts -1 (VARIANT_TRUE) into the VARIANT and
            // passing false puts 0, so the control receives the standard OLE boolean values, not 1
            // and 0.
            [System.Runtime.InteropServices.DispId(-514)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: -512
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-512)]
        stdole.StdFont pFont {
            // DISPID -512 is the OLE stock font ID. The result is an interface pointer
            // (UnmanagedType.Interface) wrapped in a runtime callable wrapper typed as
            // stdole.StdFont. The wrapper holds a COM reference on the font.
            // Marshal.ReleaseComObject can drop that reference early; otherwise it goes when the
            // wrapper is finalized. Reading the property twice may give wrappers over the same
            // underlying font.
            [System.Runtime.InteropServices.DispId(-512)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // Assigning passes the COM interface of the caller's font object, not a copy made by
            // this declaration. A System.Drawing.Font does not fit this type and must be turned
            // into a stdole font object before assignment. The put travels under DISPID -512, like
            // the getter.
            [System.Runtime.InteropServices.DispId(-512)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: -513
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-513)]
        uint ForeColor {
            // DISPID -513 is the OLE stock foreground-colour ID. It uses the same 32-bit OLE_COLOR
            // layout as BackColor, returned as VT_UI4. For example, 0x0000FF00 is pure green
            // because the middle of the three low bytes is green. Read it with
            // ColorTranslator.FromOle((int)ForeColor).
            [System.Runtime.InteropServices.DispId(-513)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // The write goes out as a VT_UI4. For a system colour,
            // ColorTranslator.ToOle(SystemColors.WindowText) returns 0x80000008, a negative int.
            // An unchecked cast to uint keeps those bits as 2147483656. The high bit marks a
            // system-colour index (8 here) rather than an RGB triple.
            [System.Runtime.InteropServices.DispId(-513)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: -515
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-515)]
        int hWnd {
            // DISPID -515 is the OLE stock window-handle ID, and the handle is returned as a
            // 32-bit int (VT_I4). Wrap it with new IntPtr(value) before passing it to APIs that
            // take IntPtr. The many methods with an int hWnd parameter take handles in this same
            // int form.
            [System.Runtime.InteropServices.DispId(-515)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // This declaration makes the handle writable; a write is an ordinary property put of a
            // VT_I4 under DISPID -515. A managed IntPtr handle needs converting to int, for
            // example with IntPtr.ToInt32, before it can be assigned here.
            [System.Runtime.InteropServices.DispId(-515)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: -525
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-525)]
        int ReadyState {
            // DISPID -525 is the OLE stock ready-state ID, read as a 32-bit VT_I4. Its values
            // follow the OLE READYSTATE numbering: 0 uninitialized, 1 loading, 2 loaded, 3
            // interactive, 4 complete. A caller that needs the control fully loaded compares the
            // result with 4.
            [System.Runtime.InteropServices.DispId(-525)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // This declaration makes ReadyState writable, carried as a VT_I4 property put under
            // DISPID -525 like any other integer property. The control decides whether to accept
            // the write.
            [System.Runtime.InteropServices.DispId(-525)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: -517
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-517)]
        string Text {
            // DISPID -517 is the OLE stock text ID, a separate dispatch member from Caption's
            // -518. Both are marshaled from BSTR to a managed string, and the marshaler frees the
            // BSTR after conversion. Whether the control backs the two with the same storage is
            // decided inside the control, not here.
            [System.Runtime.InteropServices.DispId(-517)]
            [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            // The write sends a VT_BSTR copy of the managed string under DISPID -517 with
            // DISPATCH_PROPERTYPUT. The accessor's DispId must match the property-level attribute
            // so that reads and writes of Text reach the same member.
            [System.Runtime.InteropServices.DispId(-517)]
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }
        
        /// <summary>
        /// Dispatch ID: 1
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddExcludeHwnd(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 2
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddIncludeList(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 3
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DebugMode(bool Value);
        
        /// <summary>
        /// Dispatch ID: 4
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DetachWindow(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 5
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DoMessageBox(bool Value);
        
        /// <summary>
        /// Dispatch ID: 6
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DoWindow(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 7
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool InitWB();
        
        /// <summary>
        /// Dispatch ID: 8
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short LoadUIS([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string filename);
        
        /// <summary>
        /// Dispatch ID: 9
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RefreshWindow(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 10
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ReloadUIS();
        
        /// <summary>
        /// Dispatch ID: 11
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveExcludeHwnd(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 12
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveIncludeList(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 13
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetIncludeorExcludeMode(short mode);
        
        /// <summary>
        /// Dispatch ID: 14
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetRootPath(short mode);
        
        /// <summary>
        /// Dispatch ID: 15
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetRootPathStr([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Path);
        
        /// <summary>
        /// Dispatch ID: 16
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void UndoWB();
        
        /// <summary>
        /// Dispatch ID: 17
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetRealWindowRect(int hWnd, ref int r);
        
        /// <summary>
        /// Dispatch ID: 18
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetWbHelp2Loc([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string location);
        
        /// <summary>
        /// Dispatch ID: 19
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetMenuSkinProp(bool on);
        
        /// <summary>
        /// Dispatch ID: 20
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short LoadSecondarySkin([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Skinname, short index);
        
        /// <summary>
        /// Dispatch ID: 21
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short DestroySecondarySkin(short index);
        
        /// <summary>
        /// Dispatch ID: 22
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(22)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short AddPerWindowSkin(short index, int hWnd);
        
        /// <summary>
        /// Dispatch ID: 23
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int RemovePerWindowSkin(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 24
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ExcludeExplorerBack(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 25
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(25)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetDllHandle(int handle);
        
        /// <summary>
        /// Dispatch ID: 26
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(26)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetStretchMode(bool mode);
        
        /// <summary>
        /// Dispatch ID: 27
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(27)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void EnableBansheeFix(bool setting);
        
        /// <summary>
        /// Dispatch ID: 28
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(28)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int AddAdditionalThread(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 29
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(29)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int SupportMultiThread();
        
        /// <summary>
        /// Dispatch ID: 30
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(30)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void EnableStatusSkin();
        
        /// <summary>
        /// Dispatch ID: 31
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(31)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ShowPreview([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Skinname);
        
        /// <summary>
        /// Dispatch ID: 32
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(32)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool QueryRollState(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 33
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(33)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetWindowRollState(int hWnd, short state);
        
        /// <summary>
        /// Dispatch ID: 34
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(34)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool QueryAOTState(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 35
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(35)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetAOTState(int hWnd, short state);
        
        /// <summary>
        /// Dispatch ID: 36
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(36)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        short LoadSecondarySkin2([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Skinname, short index);
        
        /// <summary>
        /// Dispatch ID: 37
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(37)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DisableWB2Features(short mode);
        
        /// <summary>
        /// Dispatch ID: 38
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(38)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool DrawSkinnedItem(ref int rect, short imgNo, short item, int hdc, int hdc2);
        
        /// <summary>
        /// Dispatch ID: 39
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(39)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DrawWindowFrame(int hwndtoclone, int winstyleofwindow, int exstyleofwindow, short state, ref int rect, int hdc);
        
        /// <summary>
        /// Dispatch ID: 40
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(40)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetSysColor(short nIndex);
        
        /// <summary>
        /// Dispatch ID: 41
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(41)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int StartSkinning();
        
        /// <summary>
        /// Dispatch ID: 42
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(42)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int ReloadUISEx();
        
        /// <summary>
        /// Dispatch ID: 43
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(43)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int AddExcludeHwndEx(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 44
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(44)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int AddIncludeListEx(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 45
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(45)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int ExcludeExplorerBackEx(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 46
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(46)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetRealWindowRectEx(int hWnd, ref int r);
        
        /// <summary>
        /// Dispatch ID: 47
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(47)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int StopSkinning();
        
        /// <summary>
        /// Dispatch ID: 48
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(48)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int DrawSkinnedItemEx(int index, ref int rect, short imgNo, short item, int hdc, int hdc2);
        
        /// <summary>
        /// Dispatch ID: 49
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(49)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetFocusMode(bool mode);
        
        /// <summary>
        /// Dispatch ID: 50
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(50)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetToolWindowMode(bool mode);
        
        /// <summary>
        /// Dispatch ID: 51
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(51)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetGamma(float gamma);
        
        /// <summary>
        /// Dispatch ID: 52
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(52)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void EnableColouring(bool mode);
        
        /// <summary>
        /// Dispatch ID: 53
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(53)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetColourValues(short blend, short red, short green, short blue);
        
        /// <summary>
        /// Dispatch ID: 54
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(54)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void PreventBackgroundSkinning(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 55
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(55)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int DrawSkinnedItemExSafe(int index, int left, int top, int right, int bottom, short imgNo, short item, int hdc, int hdc2);
        
        /// <summary>
        /// Dispatch ID: 56
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(56)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DrawWindowFrameSafe(int hwndtoclone, int winstyleofwindow, int exstyleofwindow, int state, int left, int top, int right, int bottom, int hdc);
        
        /// <summary>
        /// Dispatch ID: 57
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(57)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetUnicode(bool unicode);
        
        /// <summary>
        /// Dispatch ID: 58
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(58)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetThemeHandle([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string sectionName);
        
        /// <summary>
        /// Dispatch ID: 59
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(59)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void CloseThemeHandle(int handle);
        
        /// <summary>
        /// Dispatch ID: 60
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(60)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool DrawThemePart(int handle, int x, int y, int width, int height, int frame, int DC, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Caption);
        
        /// <summary>
        /// Dispatch ID: 61
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(61)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void PreviewSkinToDC([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string skin, int DC, int width, int height);
        
        /// <summary>
        /// Dispatch ID: 62
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(62)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void UseToolbarBackground(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 63
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(63)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetColourMode(bool mode);
        
        /// <summary>
        /// Dispatch ID: 64
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(64)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void EnableSpecialBackgroundSupport(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 65
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(65)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void EnableMenuExpansion(int percent);
        
        /// <summary>
        /// Dispatch ID: 66
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(66)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ForceBackgrounds(bool toggle);
        
        /// <summary>
        /// Dispatch ID: 67
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(67)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void UxThemeEmulation(bool toggle);
        
        /// <summary>
        /// Dispatch ID: 68
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(68)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SkinAllThreads();
        
        /// <summary>
        /// Dispatch ID: 69
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(69)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int SetWindowTheme(int hWnd, int themehandle);
        
        /// <summary>
        /// Dispatch ID: 70
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(70)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ForceSystemColours(bool Value);
        
        /// <summary>
        /// Dispatch ID: 71
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(71)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int AnimateWindow(int m_hWnd, int dwTime, int flags);
        
        /// <summary>
        /// Dispatch ID: 72
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(72)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int ToggleRegionMode(bool mode);
        
        /// <summary>
        /// Dispatch ID: 73
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(73)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetWB4FileDirectory([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Path);
        
        /// <summary>
        /// Dispatch ID: 74
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(74)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StrictThreadManagement(bool toggle);
        
        /// <summary>
        /// Dispatch ID: 75
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(75)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SkinMenuBarsWithoutCaptions();
        
        /// <summary>
        /// Dispatch ID: 76
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(76)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SkinAllThreadsOff();
        
        /// <summary>
        /// Dispatch ID: 77
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(77)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int SetVersionExpected(int version);
        
        /// <summary>
        /// Dispatch ID: 78
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(78)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetWindowRect(int h, ref int r);
        
        /// <summary>
        /// Dispatch ID: 79
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(79)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int SetAbsoluteRect(int h, ref int r);
        
        /// <summary>
        /// Dispatch ID: 80
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(80)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int SetSkinningMode(int mode);
        
        /// <summary>
        /// Dispatch ID: 81
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(81)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int PreventFontOverride(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 82
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(82)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int SetDialogLayout(int hWnd, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string LayoutName);
        
        /// <summary>
        /// Dispatch ID: 83
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(83)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int RemoveDialogLayout(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 84
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(84)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int AddExcludedHwndAndChildren(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 85
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(85)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetFontForObject(int type);
        
        /// <summary>
        /// Dispatch ID: 86
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(86)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetColourForObject(int type, short state);
        
        /// <summary>
        /// Dispatch ID: 87
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(87)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetFontForObjectEx(int type, short state);
        
        /// <summary>
        /// Dispatch ID: 88
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(88)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetWindowRectValue(int hWnd, int index);
        
        /// <summary>
        /// Dispatch ID: 89
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(89)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int RemoveAdditionalThread(int hWnd);
        
        /// <summary>
        /// Dispatch ID: 90
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(90)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int SetSpecialFrameMode(int hWnd, bool mode);
        
        /// <summary>
        /// Dispatch ID: -552
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-552)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AboutBox();
    }
}
