/*
 * Declares the COM interop types through which managed code drives an edit control and a grid,
 * each identified by a GUID. Every call crosses to the COM object through the marshaller, and no
 * state is held on the managed side. _SEditWrapper and _GridWrapper describe the members.
 * SEditWrapperClass is the creatable class whose extern methods forward to the COM object.
 * Property accessors appear as get_/set_ method pairs that share one DispId. StdFont and
 * StdPicture come from the stdole automation library.
 */
namespace Eltelix.PIA.RE7.LO_SCWrap
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using stdole;

	/// <summary>
	/// The Guid must match the interface ID the COM object exposes. Casting a COM object to this
	/// interface queries for that ID, and the cast fails if the object does not implement it.
	/// </summary>
	[ComImport, Guid("57186C3F-5ADC-4F72-B72E-6938A3678E3B"), TypeLibType(((short) 0x10d0))]
	public interface _SEditWrapper
	{
		/// <summary>
		/// SpecialName marks these two methods as a property pair. Both carry DispId 0x68030007, so
		/// late-bound calls reach the same dispatch member whether getting or putting.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x68030007)]
		bool get_ShowCalendar();
		/// <summary>
		/// The value is passed by reference ([In, Out]), so the caller must supply a variable, and
		/// anything the control writes back into it is visible after the call.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x68030007)]
		void set_ShowCalendar([In, Out] ref bool p0);
		/// <summary>
		/// The control returns a BSTR, which the marshaller converts into a managed string.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x68030002)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_Text();
		/// <summary>
		/// As with ShowCalendar, the string variable is sent as a BSTR by reference and may hold
		/// the control's string afterwards.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x68030002)]
		void set_Text([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
		/// <summary>
		/// The members below are those the plug-in uses that this copy of the type library lacked;
		/// their DispIds are not known here. TextBoxObject is the control's inner text box.
		/// </summary>
		object TextBoxObject { [return: MarshalAs(UnmanagedType.IDispatch)] get; }
		/// <summary>
		/// No MarshalAs is given, so these bool members use the COM interop default of
		/// VARIANT_BOOL.
		/// </summary>
		bool CtlEnabled { get; set; }
		bool Locked { get; set; }
		bool ShowSecondaryButton { get; set; }
		BitmapStyles style { get; set; }
		BitmapStyles styleSecondary { get; set; }
	}

	/// <summary>
	/// With no InterfaceType attribute the interface is treated as dual. Declaration order
	/// therefore fixes the vtable slot each early-bound call uses, so inserting or reordering
	/// members shifts every later call.
	/// </summary>
	[ComImport, Guid("469AD627-1D60-4ACF-BD8F-FD623917F9DF"), TypeLibType(((short) 0x10d0))]
	public interface _GridWrapper
	{
		/// <summary>
		/// Cell alignment defaults to selAlignLeft when the argument is left out.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001b)]
		void AddColumn([In, MarshalAs(UnmanagedType.BStr)] string sHeaderText, [In] int lWidth, [In] sgColTypes colType, [In] colAligns lCellAlign = colAligns.selAlignLeft);
		/// <summary>
		/// Every argument can be omitted. For example, a call with only a header text gets width 0,
		/// a non-editable column, left-aligned header and cells, number sorting, lSuperEditStyle -1
		/// and an empty buddy name.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001c)]
		void AddColumnEx([In, MarshalAs(UnmanagedType.BStr)] string sHeaderText = "", [In] int lWidth = 0, [In] sgColTypes colType = sgColTypes.sgcNonEditable, [In] colAligns lHeaderAlign = colAligns.selAlignLeft, [In] colAligns lCellAlign = colAligns.selAlignLeft, [In] bool bSortable = true, [In] sgSortTypes lSortType = sgSortTypes.sgSortNumber, [In] int lSuperEditStyle = -1, [In, MarshalAs(UnmanagedType.BStr)] string sBuddyName = "");
		/// <summary>
		/// Optional and DefaultParameterValue express the defaults in attribute form, so C# callers
		/// may drop either argument.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001d)]
		void addColumnGroup([Optional, DefaultParameterValue(""), In, MarshalAs(UnmanagedType.BStr)] string sCaption, [Optional, DefaultParameterValue(0), In] int lNumColumns);
		/// <summary>
		/// vItemData crosses as a VARIANT, so any value a variant can hold may be attached to the
		/// combo item.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001e)]
		int AddComboItem([In] int lCol, [In, MarshalAs(UnmanagedType.BStr)] string sItem, [MarshalAs(UnmanagedType.Struct), In] object vItemData);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003001f)]
		int AddComboItemByCell([In] int lRow, [In] int lCol, [In, MarshalAs(UnmanagedType.BStr)] string sItem, [In, MarshalAs(UnmanagedType.Struct)] object vItemData);
		/// <summary>
		/// oCTS must expose IDispatch and is passed by reference. bActiveOnly is also passed by
		/// reference and defaults to true when omitted.
		/// </summary>
		[DispId(0x60030020), MethodImpl(MethodImplOptions.InternalCall)]
		void LoadSuperGridComboCellFromCodeTable([In, Out, MarshalAs(UnmanagedType.IDispatch)] ref object oCTS, [In] int lRow, [In] int lColumn, [In] int lTableNumber, [Optional, In, DefaultParameterValue(false)] bool bUseShort, [DefaultParameterValue(true), In, Out, Optional] ref bool bActiveOnly);
		/// <summary>
		/// The font crosses by reference as a COM interface pointer and is paired with a string
		/// key.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030021)]
		void addCustomFont([In, Out, MarshalAs(UnmanagedType.Interface)] ref StdFont f, [MarshalAs(UnmanagedType.BStr), In] string sKey);
		[DispId(0x60030022), MethodImpl(MethodImplOptions.InternalCall)]
		void addCustomPicture([In, Out, MarshalAs(UnmanagedType.Interface)] ref StdPicture p, [In, MarshalAs(UnmanagedType.BStr)] string sKey);
		[DispId(0x60030023), MethodImpl(MethodImplOptions.InternalCall)]
		void addCustomPictureByURL([MarshalAs(UnmanagedType.BStr), In] string sURL, [MarshalAs(UnmanagedType.BStr), In] string sKey);
		/// <summary>
		/// Cols crosses by reference as a SAFEARRAY of VARIANTs, so its elements may have different
		/// types. addRowFromArray takes strings only.
		/// </summary>
		[DispId(0x60030024), MethodImpl(MethodImplOptions.InternalCall)]
		void AddRow([In, Out] ref object[] Cols);
		/// <summary>
		/// CustomFont carries IDispatchConstant, so an omitted font arrives as an empty IDispatch.
		/// lRowHeight defaults to -1.
		/// </summary>
		[DispId(0x60030025), MethodImpl(MethodImplOptions.InternalCall)]
		void addRowFromArray([In, Out] ref string[] s, [DefaultParameterValue(-1), Optional, In, Out] ref int lRowHeight, [Optional, In, Out, IDispatchConstant, MarshalAs(UnmanagedType.Interface)] ref StdFont CustomFont);
		[DispId(0x60030026), MethodImpl(MethodImplOptions.InternalCall)]
		void AdjustLastColumnToFitGrid([Optional, DefaultParameterValue(false), In] bool bRedraw);
		[DispId(0x60030027), MethodImpl(MethodImplOptions.InternalCall)]
		void AutosizeRow([Optional, DefaultParameterValue(-1), In] int lRow);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030028)]
		void Clear([Optional, DefaultParameterValue(false), In] bool bRemoveAllColumns);
		[DispId(0x60030029), MethodImpl(MethodImplOptions.InternalCall)]
		void ComboClear([Optional, In, DefaultParameterValue(-1)] int lRow, [Optional, DefaultParameterValue(-1), In] int lCol);
		/// <summary>
		/// ComboItemData has only a getter, indexed by row and column, under DispId 0x68030014.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x68030014)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object get_ComboItemData([In] int lRow, [In] int lCol);
		[DispId(0x68030013), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Struct)]
		object get_ComboItemDataByIndex([In] int lRow, [In] int lCol, [In] int lIndex);
		/// <summary>
		/// For an indexed property put, the value follows the index arguments. Here p3 is the new
		/// data for the entry at lRow, lCol, lIndex, and the getter above shares DispId 0x68030013.
		/// </summary>
		[DispId(0x68030013), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
		void set_ComboItemDataByIndex([In] int lRow, [In] int lCol, [In] int lIndex, [In, MarshalAs(UnmanagedType.Struct)] object p3);
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x68030012)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string get_ColumnGroupCaption([In] int lColumnGroup);
		/// <summary>
		/// The same convention applies: lColumnGroup is the index and p1 the caption to store.
		/// </summary>
		[DispId(0x68030012), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
		void set_ColumnGroupCaption([In] int lColumnGroup, [In, MarshalAs(UnmanagedType.BStr)] string p1);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6003002a)]
		void customizeFont([MarshalAs(UnmanagedType.BStr), In] string sFontKey, [DefaultParameterValue(-1), Optional, In] int lRow, [Optional, DefaultParameterValue(-1), In] int lCol, [In, Out, DefaultParameterValue(true), Optional] ref bool bAutosizeRow, [In, Optional, DefaultParameterValue(false), Out] ref bool bFlyOverFont);
		[DispId(0x6003002b), MethodImpl(MethodImplOptions.InternalCall)]
		void customizeHeaderPicture([In, MarshalAs(UnmanagedType.Struct), Out] ref object sPictureKey, [In] int lCol);
		[DispId(0x6003002c), MethodImpl(MethodImplOptions.InternalCall)]
		void customizePicture([In, Out, MarshalAs(UnmanagedType.Struct)] ref object sPictureKey, [Optional, DefaultParameterValue(-1), In] int lRow, [In, DefaultParameterValue(-1), Optional] int lCol, [Optional, In, Out, DefaultParameterValue(true)] ref bool bAutosizeRow);
		[DispId(0x6003002d), MethodImpl(MethodImplOptions.InternalCall)]
		void DeleteRow([In] int rowNum);
		[DispId(0x6003002e), MethodImpl(MethodImplOptions.InternalCall)]
		void deleteSelectedRows();
		[DispId(0x6003002f), MethodImpl(MethodImplOptions.InternalCall)]
		int FindResourceFromText([In, MarshalAs(UnmanagedType.BStr)] string sText);
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6803000e)]
		int get_FlyHighlightStyle();
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6803000e)]
		void set_FlyHighlightStyle([In] FlyStyles p0);
		/// <summary>
		/// The last four parameters are untyped VARIANTs marked IDispatchConstant, so each one left
		/// out arrives as an empty dispatch value rather than false or zero. Only bBold has a typed
		/// default, false.
		/// </summary>
		[DispId(0x60030030), MethodImpl(MethodImplOptions.InternalCall)]
		void SetFontCharacteristics([Optional, DefaultParameterValue(-1), In] int lRow, [DefaultParameterValue(-1), Optional, In] int lCol, [Optional, In, DefaultParameterValue(false)] bool bBold, [Optional, In, MarshalAs(UnmanagedType.Struct), IDispatchConstant] object bItalic, [Optional, In, MarshalAs(UnmanagedType.Struct), IDispatchConstant] object snSize, [Optional, In, MarshalAs(UnmanagedType.Struct), IDispatchConstant] object bStrikeThru, [Optional, MarshalAs(UnmanagedType.Struct), In, IDispatchConstant] object bUnderline);
		[DispId(0x60030031), MethodImpl(MethodImplOptions.InternalCall)]
		void SetFontBold([Optional, DefaultParameterValue(-1), In] int lRow, [Optional, DefaultParameterValue(-1), In] int lCol, [DefaultParameterValue(false), Optional, In] bool bBold);
		/// <summary>
		/// The selected row numbers come back as a SAFEARRAY that the marshaller turns into a
		/// managed int array.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030032)]
		int[] getSelectedRows();
		[DispId(0x60030033), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		string getText([In] int lRow, [In] int lCol);
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6803000d)]
		int get_headerDrawStyle();
		[MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6803000d)]
		void set_headerDrawStyle([In] headerDrawStyles p0);
		/// <summary>
		/// The parameter is passed by reference and defaults to true when omitted.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030034)]
		int MaxVisibleRows([In, Out, DefaultParameterValue(true), Optional] ref bool bIncludePartiallyVisibleRows);
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030035)]
		void SetCellLockStatus([In] int lRow, [In] int lCol, [In] lockStatuses lLockAction);
		[DispId(0x60030036), MethodImpl(MethodImplOptions.InternalCall)]
		void SetColumnLockStatus([In] int lCol, [In] lockStatuses lLockAction);
		/// <summary>
		/// bSetFocusToGrid is a by-value optional flag defaulting to false, while bPreventCellFocus
		/// is passed by reference and defaults to true.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030037)]
		void selectRow([In] int lRow, [In] sgSelRowActions lSelectAction, [Optional, In, DefaultParameterValue(false)] bool bSetFocusToGrid, [DefaultParameterValue(true), Out, In, Optional] ref bool bPreventCellFocus);
		/// <summary>
		/// Without SpecialName this is an ordinary method under DispId 0x60030038 that takes the
		/// column and its visibility.
		/// </summary>
		[DispId(0x60030038), MethodImpl(MethodImplOptions.InternalCall)]
		void set_ColVisible([In] int lCol, [In] bool bVisible);
		/// <summary>
		/// sText is a VARIANT, so non-string values can be passed. getText returns the cell as a
		/// string.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030039)]
		void setText([In] int lRow, [In] int lCol, [MarshalAs(UnmanagedType.Struct), In] object sText);
	}

	[ComImport, ClassInterface(ClassInterfaceType.None), TypeLibType(((short) 0x20)), Guid("DD02F1C2-C887-4B0C-83AC-211D3588516D"), ComSourceInterfaces("Eltelix.PIA.RE7.LO_SCWrap.__SEditWrapper\0\0")]
	public partial class SEditWrapperClass : _SEditWrapper, SEditWrapper, __SEditWrapper_Event
    {
        /// <summary>
        /// SEditWrapperClass is the creatable class: new creates the COM object by its class Guid,
        /// ClassInterfaceType.None generates no class interface, and ComSourceInterfaces names
        /// __SEditWrapper as its event source. These extern virtual methods have no managed body,
        /// and each call goes to the COM object under its DispId.
        /// </summary>
        [DispId(0x68030007), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern bool get_ShowCalendar();
        /// <summary>
        /// The setter mirrors the interface: the value goes by reference, and changes made by the
        /// control come back to the caller.
        /// </summary>
        [SpecialName, DispId(0x68030007), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_ShowCalendar([In, Out] ref bool p0);
        /// <summary>
        /// MarshalAs BStr on the return makes the marshaller build a managed string from the
        /// returned BSTR.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030002)]
        public virtual extern string get_Text();
        /// <summary>
        /// The string is sent as a BSTR by reference, so the variable may be replaced by the
        /// control's value.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030002)]
        public virtual extern void set_Text([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
    }
}
