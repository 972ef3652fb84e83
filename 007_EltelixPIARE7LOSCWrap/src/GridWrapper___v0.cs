/*
 * Declares the .NET view of a COM grid control's interface, so managed code can define columns and
 * column groups, add and delete rows, read and write cell text, fill combo lists, attach fonts and
 * pictures by key, select rows and toggle display options on a grid object created outside this
 * interface. Because the interface is marked ComImport with a fixed Guid, casting a COM object to
 * it makes the runtime query that object for this interface. Each call is then forwarded across
 * the interop boundary, with strings marshalled as BSTR, object arguments as VARIANT and arrays as
 * SAFEARRAY. Several features work in two steps, such as registering a font or picture under a
 * string key and later applying it by that key, or adding combo items and later reading their item
 * data back. The declared member order and every DispId form the binary contract with the COM
 * object, so members must not be reordered, inserted in the middle or renumbered.
 */
#pragma warning disable CS1591

namespace Eltelix.PIA.RE7.LO_SCWrap
{
    /// <summary>
    /// The Guid is the interface ID used when a COM object is cast to this type; if the object does
    /// not support that ID, the cast fails with InvalidCastException. No InterfaceType attribute is
    /// given, so the runtime treats the interface as dual: early-bound calls go through the vtable
    /// slot matching each member's declared position, and late-bound callers use the DispIds. The
    /// TypeLibType value is type-library metadata and does not change how calls are dispatched.
    /// </summary>
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(16)))]
    [global::System.Runtime.InteropServices.GuidAttribute("B0E1C5CE-8533-4219-AB50-C259E2E099A8")]
    [global::System.Runtime.InteropServices.ComImportAttribute()]
    public interface GridWrapper___v0
    {
        
        /// <summary>
        /// Defines a column from a header caption, a width and a column type; only lCellAlign may
        /// be omitted, and it then falls back to colAligns.selAlignLeft. A C# default value is
        /// compiled into each calling site, so changing a default here reaches only callers that
        /// are recompiled. MethodImplOptions.InternalCall, here and on every member, means there is
        /// no managed body: the runtime routes the call to the COM object.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003001b)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddColumn([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sHeaderText, [global::System.Runtime.InteropServices.InAttribute()] int lWidth, [global::System.Runtime.InteropServices.InAttribute()] sgColTypes colType, [global::System.Runtime.InteropServices.InAttribute()] colAligns lCellAlign = colAligns.selAlignLeft);
        
        /// <summary>
        /// Every parameter is optional, so AddColumnEx() alone is a valid call that passes an empty
        /// header, width 0, sgColTypes.sgcNonEditable, left header and cell alignment, bSortable
        /// true, sgSortTypes.sgSortNumber, lSuperEditStyle -1 and an empty sBuddyName. Named
        /// arguments let a caller change one setting, as in AddColumnEx("Qty", 80, bSortable:
        /// false). This also sets header alignment, sorting, lSuperEditStyle and a buddy name,
        /// which AddColumn cannot.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003001c)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddColumnEx([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sHeaderText = "", [global::System.Runtime.InteropServices.InAttribute()] int lWidth = 0, [global::System.Runtime.InteropServices.InAttribute()] sgColTypes colType = sgColTypes.sgcNonEditable, [global::System.Runtime.InteropServices.InAttribute()] colAligns lHeaderAlign = colAligns.selAlignLeft, [global::System.Runtime.InteropServices.InAttribute()] colAligns lCellAlign = colAligns.selAlignLeft, [global::System.Runtime.InteropServices.InAttribute()] bool bSortable = true, [global::System.Runtime.InteropServices.InAttribute()] sgSortTypes lSortType = sgSortTypes.sgSortNumber, [global::System.Runtime.InteropServices.InAttribute()] int lSuperEditStyle = -1, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sBuddyName = "");
        
        /// <summary>
        /// Both arguments are optional, with an empty caption and 0 columns as defaults. A group's
        /// caption can later be read or replaced through get_ColumnGroupCaption and
        /// set_ColumnGroupCaption, which address it by an int group number.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003001d)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void addColumnGroup([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sCaption = "", [global::System.Runtime.InteropServices.InAttribute()] int lNumColumns = 0);
        
        /// <summary>
        /// Adds a combo entry for a whole column, given by lCol. vItemData is marshalled as a
        /// VARIANT, so any boxable value, such as an int key or a string code, can travel with the
        /// display text sItem. The int result comes from the COM object. The stored data can be
        /// read back through get_ComboItemData or get_ComboItemDataByIndex.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003001e)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int AddComboItem([global::System.Runtime.InteropServices.InAttribute()] int lCol, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sItem, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object vItemData);
        
        /// <summary>
        /// Same as AddComboItem, but the entry targets one cell chosen by lRow and lCol rather than
        /// a whole column, so two rows in the same column can offer different lists.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003001f)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int AddComboItemByCell([global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] int lCol, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sItem, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object vItemData);
        
        /// <summary>
        /// oCTS is passed by reference as an IDispatch pointer in both directions, so it must hold
        /// a COM object or null, and the callee may replace the caller's variable. bUseShort may be
        /// omitted and then passes false. bActiveOnly is also optional, defaulting to true, but it
        /// is ref and In/Out, so a value the callee writes back lands in the caller's variable. The
        /// target combo cell is given by lRow and lColumn, and the list source by lTableNumber.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030020)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void LoadSuperGridComboCellFromCodeTable([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)] ref object oCTS, [global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] int lColumn, [global::System.Runtime.InteropServices.InAttribute()] int lTableNumber, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(false)] bool bUseShort, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(true)] ref bool bActiveOnly);
        
        /// <summary>
        /// Associates a stdole font with the string sKey. Later calls such as customizeFont refer
        /// to fonts only by a key string, so this key is the link between them. f travels by
        /// reference as a COM interface pointer in both directions, so the caller's font variable
        /// may come back pointing at a different object.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030021)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void addCustomFont([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)] ref stdole.StdFont f, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sKey);
        
        /// <summary>
        /// Associates a stdole picture with sKey, the same way addCustomFont does for fonts.
        /// customizePicture and customizeHeaderPicture take a picture key rather than a picture
        /// object. p is In/Out by reference, so the caller's variable may be changed on return.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030022)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void addCustomPicture([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)] ref stdole.StdPicture p, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sKey);
        
        /// <summary>
        /// Registers a picture under sKey from a URL string instead of a StdPicture object. Both
        /// arguments are plain BSTRs, so nothing is written back to the caller.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030023)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void addCustomPictureByURL([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sURL, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sKey);
        
        /// <summary>
        /// The row values travel as a SAFEARRAY of VARIANTs, passed by reference both ways. Each
        /// element may be any boxable value, for example new object[] { "Item", 3, 1.5 }. Because
        /// the array is In/Out, the callee may replace or resize it, and the caller's variable then
        /// refers to the returned array.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030024)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddRow([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] ref object[] Cols);
        
        /// <summary>
        /// Adds a row from a string array instead of AddRow's object array; s is a by-reference
        /// SAFEARRAY of BSTRs and may be replaced on return. lRowHeight is optional, passing -1
        /// when omitted, and CustomFont is an optional by-reference font pointer. Both are In/Out,
        /// so values the callee writes back reach the caller's variables.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030025)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void addRowFromArray([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] ref string[] s, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(-1)] ref int lRowHeight, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.CompilerServices.IDispatchConstantAttribute()] ref stdole.StdFont CustomFont);
        
        /// <summary>
        /// bRedraw is optional and is false when omitted. Pass true to have the call itself request
        /// a repaint.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030026)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AdjustLastColumnToFitGrid([global::System.Runtime.InteropServices.InAttribute()] bool bRedraw = false);
        
        /// <summary>
        /// Boolean properties in this interface are marshalled as VARIANT_BOOL, the default for
        /// bool on COM interfaces. The get and set accessors each repeat the property's DispId, so
        /// a late-bound caller reaches both through one ID, with the set going out as a property
        /// put.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030019)]
        bool AllowColumnSizing {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030019)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030019)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Boolean display setting, read and written through the same DispId as the property, like
        /// AllowColumnSizing.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030018)]
        bool AllowHeaderDrag {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030018)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030018)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Boolean setting, marshalled as VARIANT_BOOL like the other bool properties here.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030017)]
        bool AutoAdjustColumnSize {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030017)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030017)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// lRow is optional and passes -1 when omitted. The interface itself gives no meaning to
        /// -1; the COM object interprets it.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030027)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AutosizeRow([global::System.Runtime.InteropServices.InAttribute()] int lRow = -1);
        
        /// <summary>
        /// Write-only: there is no get accessor, so reading BGPictureURL from C# is a compile
        /// error. The value goes out as a BSTR.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030016)]
        string BGPictureURL {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030016)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            [param: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
            set;
        }
        
        /// <summary>
        /// IndexerName makes this two-argument indexer appear under the name CellType, while C#
        /// code uses it as grid[row, col]. For example, grid[2, 3] = sgColTypes.sgcNonEditable
        /// calls the setter with row 2, column 3 and the new type as its last argument, and reading
        /// grid[2, 3] calls the getter with the same two indexes.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030015)]
        [global::System.Runtime.CompilerServices.IndexerNameAttribute("CellType")]
        sgColTypes this[[global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] int lCol] {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030015)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030015)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// bRemoveAllColumns defaults to false when omitted. Passing true also requests removal of
        /// the column definitions, so AddColumn or AddColumnEx would be needed again before columns
        /// exist.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030028)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Clear([global::System.Runtime.InteropServices.InAttribute()] bool bRemoveAllColumns = false);
        
        /// <summary>
        /// Both coordinates are optional and pass -1 when omitted, so ComboClear() sends (-1, -1)
        /// and ComboClear(5) sends (5, -1). How -1 is treated is decided by the COM object.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030029)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ComboClear([global::System.Runtime.InteropServices.InAttribute()] int lRow = -1, [global::System.Runtime.InteropServices.InAttribute()] int lCol = -1);
        
        /// <summary>
        /// A read-only parameterized property exposed as a plain method, since C# cannot declare
        /// named properties that take arguments. The VARIANT result arrives as object, so the
        /// caller must cast or type-test it against the kind of value it expects, for example
        /// (int)grid.get_ComboItemData(r, c). No matching setter is declared here.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030014)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_ComboItemData([global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] int lCol);
        
        /// <summary>
        /// Reads item data for one entry of a cell's combo list by its position lIndex. It shares
        /// DispId 0x68030013 with set_ComboItemDataByIndex, because both are halves of one COM
        /// property with three index arguments.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030013)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_ComboItemDataByIndex([global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] int lCol, [global::System.Runtime.InteropServices.InAttribute()] int lIndex);
        
        /// <summary>
        /// Setter half of the same parameterized property: the new value comes last as p3 and is
        /// marshalled as a VARIANT, so any boxable value can be stored.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030013)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void set_ComboItemDataByIndex([global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] int lCol, [global::System.Runtime.InteropServices.InAttribute()] int lIndex, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object p3);
        
        /// <summary>
        /// Returns a column group's caption as a BSTR converted to a .NET string. It shares its
        /// DispId with set_ColumnGroupCaption because they are the get and put halves of one
        /// property.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030012)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        string get_ColumnGroupCaption([global::System.Runtime.InteropServices.InAttribute()] int lColumnGroup);
        
        /// <summary>
        /// Replaces a group caption. The value is the last argument p1, after the group number,
        /// following how COM property puts pass the new value last.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030012)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void set_ColumnGroupCaption([global::System.Runtime.InteropServices.InAttribute()] int lColumnGroup, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// Applies a font previously registered under sFontKey, normally through addCustomFont.
        /// lRow and lCol default to -1. bAutosizeRow (default true) and bFlyOverFont (default
        /// false) are ref and In/Out, so the callee can write back into the caller's variables.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002a)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void customizeFont([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sFontKey, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(-1)] int lRow, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(-1)] int lCol, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(true)] ref bool bAutosizeRow, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(false)] ref bool bFlyOverFont);
        
        /// <summary>
        /// The picture key is a by-reference VARIANT rather than a string, so a caller boxes it,
        /// e.g. object key = "logo", and the callee may change that variable. lCol selects the
        /// header column.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002b)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void customizeHeaderPicture([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] ref object sPictureKey, [global::System.Runtime.InteropServices.InAttribute()] int lCol);
        
        /// <summary>
        /// Applies a registered picture to a cell. The key is a by-reference VARIANT as in
        /// customizeHeaderPicture. lRow and lCol default to -1, and bAutosizeRow is an optional
        /// In/Out flag defaulting to true that the callee may overwrite.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002c)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void customizePicture([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] ref object sPictureKey, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(-1)] int lRow, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(-1)] int lCol, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(true)] ref bool bAutosizeRow);
        
        /// <summary>
        /// Removes one row by number. deleteSelectedRows works from the current selection instead,
        /// which can be changed through selectRow.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002d)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DeleteRow([global::System.Runtime.InteropServices.InAttribute()] int rowNum);
        
        /// <summary>
        /// Takes no arguments and acts on the control's current row selection, which
        /// getSelectedRows and SelectedRowCount report.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002e)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void deleteSelectedRows();
        
        /// <summary>
        /// Passes a BSTR and gets back an int computed by the COM object.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6003002f)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int FindResourceFromText([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string sText);
        
        /// <summary>
        /// Boolean display setting, marshalled as VARIANT_BOOL.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030011)]
        bool FlatScrollBars {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030011)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030011)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Boolean setting that controls the fly-over behaviour, which FlyOverFont and
        /// FlyHighlightStyle also configure.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030010)]
        bool FlyOverEffects {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030010)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030010)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// The font crosses as a COM interface pointer both ways. The getter hands back a runtime
        /// wrapper around the control's font object, and the setter passes the caller's font
        /// reference.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000f)]
        stdole.StdFont FlyOverFont {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000f)]
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000f)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            [param: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Interface)]
            set;
        }
        
        /// <summary>
        /// Exposed as a get_/set_ method pair rather than a property because the getter returns int
        /// while the setter takes FlyStyles, and a C# property has one type. A caller compares by
        /// casting, e.g. (FlyStyles)grid.get_FlyHighlightStyle().
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000e)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int get_FlyHighlightStyle();
        
        /// <summary>
        /// Setter half of FlyHighlightStyle; it shares the getter's DispId and takes a FlyStyles
        /// value.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000e)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void set_FlyHighlightStyle([global::System.Runtime.InteropServices.InAttribute()] FlyStyles p0);
        
        /// <summary>
        /// lRow and lCol default to -1 and bBold to false. bItalic, snSize, bStrikeThru and
        /// bUnderline are VARIANTs rather than typed values and may each be omitted, so a caller
        /// boxes whatever it passes, for example true for bItalic or 12 for snSize.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030030)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetFontCharacteristics([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(-1)] int lRow, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(-1)] int lCol, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(false)] bool bBold, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] [global::System.Runtime.CompilerServices.IDispatchConstantAttribute()] object bItalic, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] [global::System.Runtime.CompilerServices.IDispatchConstantAttribute()] object snSize, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] [global::System.Runtime.CompilerServices.IDispatchConstantAttribute()] object bStrikeThru, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] [global::System.Runtime.CompilerServices.IDispatchConstantAttribute()] object bUnderline);
        
        /// <summary>
        /// A narrower form of SetFontCharacteristics that only sets boldness. All three arguments
        /// are optional, so SetFontBold() sends -1, -1 and false.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030031)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetFontBold([global::System.Runtime.InteropServices.InAttribute()] int lRow = -1, [global::System.Runtime.InteropServices.InAttribute()] int lCol = -1, [global::System.Runtime.InteropServices.InAttribute()] bool bBold = false);
        
        /// <summary>
        /// The array comes back from a SAFEARRAY of ints, the default array marshalling on COM
        /// interfaces, and is a new managed array owned by the caller.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030032)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int[] getSelectedRows();
        
        /// <summary>
        /// Returns the cell text as a string. The matching setter, setText, accepts any VARIANT
        /// value instead of a string.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030033)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.BStr)]
        string getText([global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] int lCol);
        
        /// <summary>
        /// Same split as FlyHighlightStyle: the getter returns a plain int, while
        /// set_headerDrawStyle takes headerDrawStyles, so callers cast when comparing.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000d)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int get_headerDrawStyle();
        
        /// <summary>
        /// Setter half of headerDrawStyle, sharing the getter's DispId.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000d)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void set_headerDrawStyle([global::System.Runtime.InteropServices.InAttribute()] headerDrawStyles p0);
        
        /// <summary>
        /// Integer header height, readable and writable. The units are defined by the COM object.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000c)]
        int headerHeight {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000c)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000c)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// bIncludePartiallyVisibleRows is optional, defaulting to true, but it is ref and In/Out,
        /// so the callee may write a value back into the caller's variable.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030034)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int MaxVisibleRows([global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(true)] ref bool bIncludePartiallyVisibleRows);
        
        /// <summary>
        /// Read-only. The value is an IDispatch pointer typed only as object, so members can be
        /// reached only through late binding, for example by assigning it to a dynamic variable, or
        /// by casting to an interface that the object supports.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000b)]
        object MultiLineTextBox {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000b)]
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IDispatch)]
            get;
        }
        
        /// <summary>
        /// Read-only row count; there is no setter.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000a)]
        int RowCount {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x6803000a)]
            get;
        }
        
        /// <summary>
        /// Integer row height, readable and writable. addRowFromArray also accepts an optional
        /// per-call lRowHeight.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030009)]
        int RowHeight {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030009)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030009)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Gets or sets the selection behaviour as a selectModes value.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030008)]
        selectModes SelectionMode {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030008)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030008)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Locks or unlocks a single cell according to lLockAction. SetColumnLockStatus does the
        /// same for a whole column.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030035)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetCellLockStatus([global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] int lCol, [global::System.Runtime.InteropServices.InAttribute()] lockStatuses lLockAction);
        
        /// <summary>
        /// Column-wide form of SetCellLockStatus; it takes a column number and a lockStatuses
        /// value.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030036)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetColumnLockStatus([global::System.Runtime.InteropServices.InAttribute()] int lCol, [global::System.Runtime.InteropServices.InAttribute()] lockStatuses lLockAction);
        
        /// <summary>
        /// Despite its verb-like name this is a readable and writable bool property, not a method,
        /// so it is used as grid.SetReDraw = false and read back the same way.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030007)]
        bool SetReDraw {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030007)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030007)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Read-only count of selected rows, while getSelectedRows returns their numbers.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030006)]
        int SelectedRowCount {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030006)]
            get;
        }
        
        /// <summary>
        /// lSelectAction is a required sgSelRowActions value. bSetFocusToGrid is an optional plain
        /// bool defaulting to false. bPreventCellFocus is optional and defaults to true, but as an
        /// In/Out ref the callee may overwrite the caller's variable.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030037)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void selectRow([global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] sgSelRowActions lSelectAction, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(false)] bool bSetFocusToGrid, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.OutAttribute()] [global::System.Runtime.InteropServices.OptionalAttribute()] [global::System.Runtime.InteropServices.DefaultParameterValueAttribute(true)] ref bool bPreventCellFocus);
        
        /// <summary>
        /// A write-only parameterized setting declared as a method with no getter, so a column's
        /// visibility cannot be read back through this interface.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030038)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void set_ColVisible([global::System.Runtime.InteropServices.InAttribute()] int lCol, [global::System.Runtime.InteropServices.InAttribute()] bool bVisible);
        
        /// <summary>
        /// sText is a VARIANT rather than a string, so a number or other boxable value can be
        /// passed directly, e.g. setText(1, 2, 42). getText later returns the cell's content as a
        /// string.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x60030039)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void setText([global::System.Runtime.InteropServices.InAttribute()] int lRow, [global::System.Runtime.InteropServices.InAttribute()] int lCol, [global::System.Runtime.InteropServices.InAttribute()] [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.Struct)] object sText);
        
        /// <summary>
        /// Boolean display setting marshalled as VARIANT_BOOL.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030005)]
        bool ShowColGridLines {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030005)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030005)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Boolean display setting; the header row is where addColumnGroup captions and
        /// customizeHeaderPicture pictures are shown.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030004)]
        bool ShowHeaders {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030004)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030004)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Boolean display setting marshalled as VARIANT_BOOL.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030003)]
        bool ShowRowGridLines {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030003)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030003)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Boolean display setting marshalled as VARIANT_BOOL.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030002)]
        bool ShowRowSelectors {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030002)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030002)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// The lowercase name is part of the COM binding only for late-bound callers, which look it
        /// up by DispId, so renaming it in C# would not change what it calls.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030001)]
        sgGridStyles style {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030001)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030001)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
        
        /// <summary>
        /// Boolean mode setting, readable and writable through one DispId like the other bool
        /// properties.
        /// </summary>
        [global::System.Runtime.InteropServices.DispIdAttribute(0x68030000)]
        bool VirtualMode {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030000)]
            get;
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            [global::System.Runtime.InteropServices.DispIdAttribute(0x68030000)]
            [param: global::System.Runtime.InteropServices.InAttribute()]
            set;
        }
    }
}
