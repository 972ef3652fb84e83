/*
 * Declares the managed side of a COM grid control: two int-backed enums of picture styles and
 * highlight modes, and a COM-imported class whose extern members the runtime forwards to the
 * native control. Every call on GridWrapperClass crosses into COM, with strings sent as BSTR and
 * object arguments as VARIANT. The DispId on each member is what identifies it to late-bound
 * callers. Property accessors come in get_/set_ pairs that share one DispId, while ordinary
 * methods use a separate, sequential DispId range. Events are exposed through the source interface
 * named on the class.
 */
namespace Eltelix.PIA.RE7.LO_SCWrap {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The enum is int-backed, so values pass to COM unchanged; the native side receives only the
    /// numbers, never the member names.
    /// </summary>
    [Guid("44620B40-DA3E-40FA-9487-11DF2FE23E14")]
    public enum BitmapStyles : int {
        /// <summary>
        /// Values run without a gap from 1 to 71, and 0 has no name, so default(BitmapStyles)
        /// prints as the bare number 0.
        /// </summary>
        styEllipses = 1,
        styBinoculars = 2,
        styCalculator = 3,
        styCalendar = 4,
        styDropDown = 5,
        styMagnifyingGlass = 6,
        stySummation = 7,
        styIdea = 8,
        styEarth = 9,
        styDesign = 10,
        styExcel = 11,
        stySmallX = 12,
        styHardDrive2 = 13,
        styCDRom = 14,
        styCube = 15,
        styWordDoc = 16,
        styGreenCheck = 17,
        styQuestionCheck = 18,
        styDocCheck = 19,
        styFolderX = 20,
        styBackArrow = 21,
        styCupOfJoe = 22,
        styPushPin = 23,
        styFlagX = 24,
        styPrinter = 25,
        styLeftArrow = 26,
        styRightArrow = 27,
        styMagnifyPaper = 28,
        styComputer = 29,
        stySecureHead = 30,
        styFolder = 31,
        styFolderOpen = 32,
        styCut = 33,
        styCopy = 34,
        styPaste = 35,
        styConnectComputer = 36,
        styExclamation = 37,
        styAnotherWorld = 38,
        styGraph = 39,
        styBook = 40,
        styDatabase = 41,
        styRuler = 42,
        styGlasses = 43,
        styHead = 44,
        styOpenBook = 45,
        styTrafficLight = 46,
        styHardDrive = 47,
        styRedLight = 48,
        styYellowLight = 49,
        styGreenLight = 50,
        styPlayButton = 51,
        styStopButton = 52,
        styBookKey = 53,
        styInfo = 54,
        styStop = 55,
        styWindowsExclamation = 56,
        styLock = 57,
        styKey = 58,
        styWinLogo = 59,
        styCheckList = 60,
        styCoolPrinter = 61,
        sty3DCube = 62,
        styIE = 63,
        styDown = 64,
        styQuestionBubble = 65,
        styPen2 = 66,
        styDeluxeBinocs = 67,
        styDisk2 = 68,
        styDrive3 = 69,
        styShaun = 70,
        styOurLeader = 71,
        /// <summary>
        /// The values jump from 71 to 98, so 72 through 97 have no name, and casting any of them
        /// gives an unnamed enum value.
        /// </summary>
        styUseCustomPicture = 98,
        /// <summary>
        /// The plug-in's names for the drop-down list button and the ellipsis (search) button.
        /// </summary>
        kStyleCodeTableListOnLook = styDropDown,
        /// <summary>
        /// Both aliases repeat existing values (5 and 1), so ToString or Enum.GetName on 1 or 5 may
        /// return either name of the pair, and a switch cannot list an alias and its original as
        /// separate cases.
        /// </summary>
        kStyleOperatorList = styEllipses,
    }
    
    /// <summary>
    /// These are the highlight modes passed to set_FlyHighlightStyle; no member is 0, so an unset
    /// field of this type holds an unnamed value.
    /// </summary>
    [Guid("364CB32B-35EB-4CE2-9028-8BDC19D11FC8")]
    public enum FlyStyles : int {
        flyStyHighlightEntireRow = 1,
        flyStyHighlightActiveCell = 2,
        flyStyHighlightSpecificCells = 3,
    }

    [ComImport()]
    [Guid("4DDC0561-412F-4726-BC73-E89B4D623C66")]
    [ComSourceInterfacesAttribute("Eltelix.PIA.RE7.LO_SCWrap.__GridWrapper\0\0")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FControl)]
    public partial class GridWrapperClass : _GridWrapper, GridWrapper, __GridWrapper_Event {

        /// <summary>
        /// The body is extern, so nothing in this class checks sHeaderText, lWidth or the enum
        /// values before they reach the native side; only lCellAlign may be omitted, defaulting to
        /// selAlignLeft.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003001B)]
        public virtual extern void AddColumn([In] [MarshalAs(UnmanagedType.BStr)] string sHeaderText, [In] int lWidth,
            [In] sgColTypes colType, [In] colAligns lCellAlign = colAligns.selAlignLeft);
        
        /// <summary>
        /// Every parameter is optional, so AddColumnEx() with no arguments sends an empty header,
        /// width 0, a non-editable sortable column with number sorting, left alignment for header
        /// and cells, super-edit style -1 and an empty buddy name.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003001C)]
        public virtual extern void AddColumnEx([In] [MarshalAs(UnmanagedType.BStr)] string sHeaderText = "",
            [In] int lWidth = 0, [In] sgColTypes colType = sgColTypes.sgcNonEditable,
            [In] colAligns lHeaderAlign = colAligns.selAlignLeft, [In] colAligns lCellAlign = colAligns.selAlignLeft,
            [In] bool bSortable = true, [In] sgSortTypes lSortType = sgSortTypes.sgSortNumber,
            [In] int lSuperEditStyle = -1, [In] [MarshalAs(UnmanagedType.BStr)] string sBuddyName = "");
        
        /// <summary>
        /// With no arguments, the call sends an empty caption and a column count of 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003001D)]
        public virtual extern void addColumnGroup([In] [MarshalAs(UnmanagedType.BStr)] string sCaption = "",
            [In] int lNumColumns = 0);
        
        /// <summary>
        /// vItemData is marshaled as a VARIANT, so any value convertible to one can be stored
        /// alongside the combo text; the int result comes straight from the native call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003001E)]
        public virtual extern int AddComboItem([In] int lCol, [In] [MarshalAs(UnmanagedType.BStr)] string sItem,
            [In] [MarshalAs(UnmanagedType.Struct)] object vItemData);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003001F)]
        public virtual extern int AddComboItemByCell([In] int lRow, [In] int lCol,
            [In] [MarshalAs(UnmanagedType.BStr)] string sItem,
            [In] [MarshalAs(UnmanagedType.Struct)] object vItemData);
        
        /// <summary>
        /// oCTS is passed by reference as an IDispatch pointer, so the argument must be COM-visible
        /// and the callee may replace it. bActiveOnly is also in/out, so a caller's variable can
        /// come back changed. When omitted, bUseShort sends false and bActiveOnly sends true.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030020)]
        public virtual extern void LoadSuperGridComboCellFromCodeTable([In] [Out] [MarshalAs(UnmanagedType.IDispatch)] ref object oCTS,
            [In] int lRow, [In] int lColumn, [In] int lTableNumber,
            [In, DefaultParameterValue(false)] [Optional] bool bUseShort,
            [In] [Out, DefaultParameterValue(true)] [Optional] ref bool bActiveOnly);
        
        /// <summary>
        /// Font and picture objects travel by reference as stdole interfaces paired with the string
        /// sKey; because of the ref, the caller's variable may be reassigned on return.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030021)]
        public virtual extern void addCustomFont([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref stdole.StdFont f,
            [In] [MarshalAs(UnmanagedType.BStr)] string sKey);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030022)]
        public virtual extern void addCustomPicture([In] [Out] [MarshalAs(UnmanagedType.Interface)] ref stdole.StdPicture p,
            [In] [MarshalAs(UnmanagedType.BStr)] string sKey);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030023)]
        public virtual extern void addCustomPictureByURL([In] [MarshalAs(UnmanagedType.BStr)] string sURL,
            [In] [MarshalAs(UnmanagedType.BStr)] string sKey);
        
        /// <summary>
        /// The array is passed by reference, so the callee may hand back a different array. AddRow
        /// takes objects sent as variants, while addRowFromArray below takes strings only.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030024)]
        public virtual extern void AddRow([In] [Out] ref object[] Cols);
        
        /// <summary>
        /// lRowHeight defaults to -1. When omitted, CustomFont receives a null dispatch wrapper
        /// because of IDispatchConstant, not a missing-value marker. Both are in/out, so variables
        /// passed in may change.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030025)]
        public virtual extern void addRowFromArray([In] [Out] ref string[] s,
            [In] [Out, DefaultParameterValue(-1)] [Optional] ref int lRowHeight,
            [In] [Out] [Optional] [MarshalAs(UnmanagedType.Interface)] [IDispatchConstant] ref stdole.StdFont CustomFont);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030026)]
        public virtual extern void AdjustLastColumnToFitGrid([In] bool bRedraw = false);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030027)]
        public virtual extern void AutosizeRow([In] int lRow = -1);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030028)]
        public virtual extern void Clear([In] bool bRemoveAllColumns = false);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030029)]
        public virtual extern void ComboClear([In] int lRow = -1, [In] int lCol = -1);
        
        /// <summary>
        /// This is a property getter with parameters, where the row and column act as indexes. The
        /// VARIANT result arrives as object, so callers must cast it or test its type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0x68030014)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_ComboItemData([In] int lRow, [In] int lCol);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0x68030013)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_ComboItemDataByIndex([In] int lRow, [In] int lCol, [In] int lIndex);
        
        /// <summary>
        /// It shares DispId 0x68030013 with get_ComboItemDataByIndex above, and in the COM
        /// property-put layout the value p3 comes after the three index arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0x68030013)]
        public virtual extern void set_ComboItemDataByIndex([In] int lRow, [In] int lCol, [In] int lIndex,
            [In] [MarshalAs(UnmanagedType.Struct)] object p3);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0x68030012)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_ColumnGroupCaption([In] int lColumnGroup);

        /// <summary>
        /// This setter writes the caption that get_ColumnGroupCaption reads; the new text p1
        /// follows the group index.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0x68030012)]
        public virtual extern void set_ColumnGroupCaption([In] int lColumnGroup,
            [In] [MarshalAs(UnmanagedType.BStr)] string p1);

        /// <summary>
        /// The font key is passed as a BSTR, and lRow and lCol send -1 when omitted. bAutosizeRow
        /// (default true) and bFlyOverFont (default false) are in/out, so variables passed in may
        /// be written back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003002A)]
        public virtual extern void customizeFont([In] [MarshalAs(UnmanagedType.BStr)] string sFontKey,
            [In, DefaultParameterValue(-1)] [Optional] int lRow, [In, DefaultParameterValue(-1)] [Optional] int lCol,
            [In] [Out, DefaultParameterValue(true)] [Optional] ref bool bAutosizeRow,
            [In] [Out, DefaultParameterValue(false)] [Optional] ref bool bFlyOverFont);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003002B)]
        public virtual extern void customizeHeaderPicture([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object sPictureKey,
            [In] int lCol);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003002C)]
        public virtual extern void customizePicture([In] [Out] [MarshalAs(UnmanagedType.Struct)] ref object sPictureKey,
            [In, DefaultParameterValue(-1)] [Optional] int lRow, [In, DefaultParameterValue(-1)] [Optional] int lCol,
            [In] [Out, DefaultParameterValue(true)] [Optional] ref bool bAutosizeRow);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003002D)]
        public virtual extern void DeleteRow([In] int rowNum);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003002E)]
        public virtual extern void deleteSelectedRows();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x6003002F)]
        public virtual extern int FindResourceFromText([In] [MarshalAs(UnmanagedType.BStr)] string sText);
        
        /// <summary>
        /// The getter returns a plain int while the setter below takes FlyStyles, so a value read
        /// back needs a cast. A number outside 1–3 casts without error but matches no member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0x6803000E)]
        public virtual extern int get_FlyHighlightStyle();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0x6803000E)]
        public virtual extern void set_FlyHighlightStyle([In] FlyStyles p0);
        
        /// <summary>
        /// bBold is a typed bool defaulting to false. Italic, size, strike-through and underline
        /// are VARIANTs sent as null dispatch wrappers when omitted, so those four are not bound to
        /// one managed type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030030)]
        public virtual extern void SetFontCharacteristics([In, DefaultParameterValue(-1)] [Optional] int lRow,
            [In, DefaultParameterValue(-1)] [Optional] int lCol, [In, DefaultParameterValue(false)] [Optional] bool bBold,
            [In] [Optional] [MarshalAs(UnmanagedType.Struct)] [IDispatchConstant] object bItalic,
            [In] [Optional] [MarshalAs(UnmanagedType.Struct)] [IDispatchConstant] object snSize,
            [In] [Optional] [MarshalAs(UnmanagedType.Struct)] [IDispatchConstant] object bStrikeThru,
            [In] [Optional] [MarshalAs(UnmanagedType.Struct)] [IDispatchConstant] object bUnderline);
        
        /// <summary>
        /// All three parameters have C# defaults, so SetFontBold() with no arguments sends -1, -1
        /// and false.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030031)]
        public virtual extern void SetFontBold([In] int lRow = -1, [In] int lCol = -1, [In] bool bBold = false);
        
        /// <summary>
        /// The interop marshaler builds the returned int array from the native result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030032)]
        public virtual extern int[] getSelectedRows();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030033)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getText([In] int lRow, [In] int lCol);

        /// <summary>
        /// This pair has the same int-versus-enum split as FlyHighlightStyle: get_headerDrawStyle
        /// returns int and set_headerDrawStyle takes headerDrawStyles.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0x6803000D)]
        public virtual extern int get_headerDrawStyle();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0x6803000D)]
        public virtual extern void set_headerDrawStyle([In] headerDrawStyles p0);

        /// <summary>
        /// The flag is in/out and sends true when omitted, and a variable passed in may be written
        /// back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030034)]
        public virtual extern int MaxVisibleRows([In] [Out, DefaultParameterValue(true)] [Optional] ref bool bIncludePartiallyVisibleRows);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030035)]
        public virtual extern void SetCellLockStatus([In] int lRow, [In] int lCol, [In] lockStatuses lLockAction);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030036)]
        public virtual extern void SetColumnLockStatus([In] int lCol, [In] lockStatuses lLockAction);
        
        /// <summary>
        /// bSetFocusToGrid is passed by value but bPreventCellFocus is in/out; when omitted, they
        /// send false and true.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030037)]
        public virtual extern void selectRow([In] int lRow, [In] sgSelRowActions lSelectAction,
            [In, DefaultParameterValue(false)] [Optional] bool bSetFocusToGrid,
            [In, Out, DefaultParameterValue(true)] [Optional] ref bool bPreventCellFocus);
        
        /// <summary>
        /// Despite the set_ prefix, this is an ordinary method with a method-range DispId and no
        /// SpecialName, so it is called as set_ColVisible(lCol, bVisible) rather than through
        /// property syntax.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030038)]
        public virtual extern void set_ColVisible([In] int lCol, [In] bool bVisible);
        
        /// <summary>
        /// sText is a VARIANT, not a string, so numbers and other convertible values can be passed,
        /// whereas getText returns a BSTR string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030039)]
        public virtual extern void setText([In] int lRow, [In] int lCol, [In] [MarshalAs(UnmanagedType.Struct)] object sText);
    }
}
