/*
 * Declares the COM-facing types for a grid wrapper and an edit wrapper. The enums, each with a
 * fixed GUID, cover lock state, header drawing, sort direction, alignment, selection mode, row
 * action, column type and grid style. Several enums add second names that share a value with an
 * original member, so either spelling passes the same number across COM. Two IDispatch interfaces
 * follow, each with a same-shaped delegate per method, strings marshaled as BSTR and ref
 * parameters that let the receiver hand values back. Nothing here holds state or runs code.
 */
using System;
using System.Runtime.InteropServices;

namespace Eltelix.PIA.RE7.LO_SCWrap
{
    /// <summary>
    /// LockStates Enum
    /// </summary>
    [Guid("8F0F9DD1-32FD-4FBD-B634-AAB247CACE5B")]
    public enum lockStatuses
	{
		/// <summary>
		/// Because aliases below share 0 and 1, Enum.ToString or Enum.GetName on these values may
		/// return any name sharing the value, so compare lockStatuses by value, not by name.
		/// </summary>
		sgUnLock   = 0,
		sgLock     = 1,
		/// <summary>
		/// Names the plug-in uses (it was written against another version of the type library).
		/// LS_LOCKSILENTLY locks the cell without giving it the locked look.
		/// </summary>
		sgLockNone      = sgUnLock,
		UNLOCKED        = sgUnLock,
		sgFullLock      = sgLock,
		EBBCellLocked   = sgLock,
		/// <summary>
		/// The only value beyond the two base states; no alias maps to it.
		/// </summary>
		LS_LOCKSILENTLY = 2
	}

	/// <summary>
	/// HeaderDrawStyles Enum
	/// </summary>
	[Guid("F2B803DF-DAD3-47B3-9D02-DC3632D6DDF7")]
	public enum headerDrawStyles
	{
		/// <summary>
		/// Zero is the default, so an unset headerDrawStyles value draws only existing columns.
		/// </summary>
		hdrDrawOnlyExistingColumns           = 0,
		hdrDrawAdditionalHeaderToFillGrid    = 1
	}

	/// <summary>
	/// Sort Directions Enum
	/// </summary>
	[Guid("DD32AB0F-9ABB-46CF-A8BE-C79E54071C59")]
	public enum sgSortDirections
	{
		/// <summary>
		/// Numbering starts at 1, so default(sgSortDirections) is 0, which matches no member; set a
		/// direction explicitly.
		/// </summary>
		sgSortAscending  = 1,
		sgSortDescending = 2
	}

    /// <summary>
    /// ColAligns Enum
    /// </summary>
    [Guid("98952735-FAC9-42E1-86B5-2499D56AA9FC")]
    public enum colAligns
    {
        /// <summary>
        /// Values follow a three-by-three pattern: value % 3 gives left, center or right (0, 1, 2)
        /// and value / 3 gives middle, top or bottom. For example selAlignBottomRight is 8, so 8 %
        /// 3 = 2 (right) and 8 / 3 = 2 (bottom).
        /// </summary>
        selAlignLeft = 0,
        selAlignCenter = 1,
        selAlignRight = 2,
        selAlignTopLeft = 3,
        selAlignTopCenter = 4,
        selAlignTopRight = 5,
        selAlignBottomLeft = 6,
        selAlignBottomCenter = 7,
        selAlignBottomRight = 8,
        /// <summary>
        /// Names the plug-in uses for the same alignments.
        /// </summary>
        LEFT = selAlignLeft,
        /// <summary>
        /// LEFT and ColAlignLeft both equal 0. In a switch on colAligns only one of the three names
        /// for 0 can be a case label, because another would be a duplicate case.
        /// </summary>
        ColAlignLeft = selAlignLeft,
        CENTER = selAlignCenter
    }
    /// <summary>
    /// SelectModes Enum
    /// </summary>
    [Guid("49DF178F-78F7-495F-97CF-D364575DB28C")]
    public enum selectModes
	{
		/// <summary>
		/// Values 0 to 5 run without gaps or aliases, so each number maps back to one name.
		/// </summary>
		selModeNone            = 0,
		selModeSingle          = 1,
		selModeMulti           = 2,
		selModeNoneWithFocus   = 3,
		selModeCell            = 4,
		selModeCellExtended    = 5
	}

	/// <summary>
	/// Select Row Actions Enum
	/// </summary>
	[Guid("6AD3FAE9-3AFF-48C9-AE7C-6482184DCEE7")]
	public enum sgSelRowActions
	{
		/// <summary>
		/// Starts at 1 like sgSortDirections, so 0 is not a member.
		/// </summary>
		sgSelectRow          = 1,
		sgClearRowSelection  = 2,
		/// <summary>
		/// sgClearSelectedCheck below equals this 3, so passing either sends the same action.
		/// </summary>
		sgSelectOnlyThisRow  = 3,
		/// <summary>
		/// The plug-in's name for selecting only the given row.
		/// </summary>
		sgClearSelectedCheck = sgSelectOnlyThisRow
	}

	/// <summary>
	/// Column Types Enum
	/// </summary>
	[Guid("B8830B0F-8A0E-418E-9294-57ECF1FC83F2")]
	public enum sgColTypes
	{
		/// <summary>
		/// Base values run 0 to 11 without gaps, and every alias below maps to one of them, so the
		/// enum has exactly twelve distinct numbers.
		/// </summary>
		sgcNonEditable      = 0,
		sgcEdit             = 1,
		sgcCombo            = 2,
		sgcCheckBox         = 3,
		sgcDate             = 4,
		sgcAmount           = 5,
		sgcGenericSuperEdit = 6,
		sgcCustomBuddy      = 7,
		sgc3DRect           = 8,
		sgcEditCombo        = 9,
		sgcMultiLineEdit    = 10,
		sgcMultiLineNonEdit = 11,
		/// <summary>
		/// Names the plug-in uses for the same column types. The move-text types are editable
		/// text; the list columns (sgCHARACTER, LO_COLTYPE_CONS) and sgLocation are multi-line
		/// read-only text.
		/// </summary>
		LABEL               = sgcNonEditable,
		EDIT                = sgcEdit,
		sgMoveText          = sgcEdit,
		COMBO               = sgcCombo,
		CHECK               = sgcCheckBox,
		/// <summary>
		/// CHECK, sgCheck, sgColCheck and sgCellTypeCheckBox all equal 3.
		/// </summary>
		sgCheck             = sgcCheckBox,
		sgColCheck          = sgcCheckBox,
		sgCellTypeCheckBox  = sgcCheckBox,
		DATE_COLUMN         = sgcDate,
		NUMBER_COLUMN       = sgcAmount,
		/// <summary>
		/// TABLE_COMBO is the editable combo (9), not plain sgcCombo (2).
		/// </summary>
		TABLE_COMBO         = sgcEditCombo,
		sgMoveLText         = sgcMultiLineEdit,
		sgLocation          = sgcMultiLineNonEdit,
		sgCHARACTER         = sgcMultiLineNonEdit,
		LO_COLTYPE_CONS     = sgcMultiLineNonEdit
	}

	/// <summary>
	/// Grid Styles Enum
	/// </summary>
	[Guid("D4147DBF-BD33-49AD-B587-F9AD8868B8E6")]
	public enum sgGridStyles
	{
		/// <summary>
		/// Zero, the default, selects grdTraditional.
		/// </summary>
		grdTraditional = 0,
		grdWebGrid     = 1,
		grd3dLite      = 2
	}

	///////////////////////// 
	// GridWrapper Interface
	///////////////////////// 

	[ComVisible(false)] public delegate void __GridWrapper_AfterDeletionEventHandler  (int lNumRowsDeleted);
	/// <summary>
	/// Each delegate here matches, argument for argument, the __GridWrapper method named by its
	/// suffix. ComVisible(false) keeps the delegates out of any exported type library.
	/// </summary>
	[ComVisible(false)] public delegate void __GridWrapper_AfterSortEventHandler      (int lColBeingSorted);
	[ComVisible(false)] public delegate void __GridWrapper_BeforeSortEventHandler     (int lColBeingSorted);
	[ComVisible(false)] public delegate void __GridWrapper_CellClickEventHandler      (int lRow, int lCol, [MarshalAs(UnmanagedType.BStr)] string sText);
	[ComVisible(false)] public delegate void __GridWrapper_CellGotFocusEventHandler   (int lRow, int lCol, [MarshalAs(UnmanagedType.BStr)] string sContents);
	/// <summary>
	/// bCancel is passed by reference, so the handler can return a value to the caller.
	/// </summary>
	[ComVisible(false)] public delegate void __GridWrapper_CellLostFocusEventHandler  (int lRow, int lCol, [MarshalAs(UnmanagedType.BStr)] string sContents, ref bool bCancel);
	[ComVisible(false)] public delegate void __GridWrapper_CellSelChangedEventHandler (int lRow, int lCol, int lPreviousRow, int lPreviousCol);
	[ComVisible(false)] public delegate void __GridWrapper_CheckBoxClickEventHandler  (int lRow, int lCol, [MarshalAs(UnmanagedType.BStr)] string sText);
	[ComVisible(false)] public delegate void __GridWrapper_ClickEventHandler          (int lRow, int lCol);
	[ComVisible(false)] public delegate void __GridWrapper_DoubleClickEventHandler    (int lRow, int lCol);
	/// <summary>
	/// KeyCode and Shift are 16-bit and passed by reference, so the handler can change them for the
	/// caller.
	/// </summary>
	[ComVisible(false)] public delegate void __GridWrapper_EditKeyDownEventHandler    (int lRow, int lCol, ref Int16 KeyCode, ref Int16 Shift);
	[ComVisible(false)] public delegate void __GridWrapper_EditKeyPressEventHandler   (ref Int16 KeyAscii);
	[ComVisible(false)] public delegate void __GridWrapper_EditKeyUpEventHandler      (int lRow, int lCol, ref Int16 KeyCode, ref Int16 Shift);
	/// <summary>
	/// Unlike Click, only the column is given, and it is passed by reference.
	/// </summary>
	[ComVisible(false)] public delegate void __GridWrapper_HeaderClickEventHandler    (ref int lCol);
	[ComVisible(false)] public delegate void __GridWrapper_KeyDownEventHandler        (ref Int16 KeyCode, ref Int16 Shift);
	[ComVisible(false)] public delegate void __GridWrapper_KeyUpEventHandler          (ref Int16 KeyCode, ref Int16 Shift);
	[ComVisible(false)] public delegate void __GridWrapper_MouseDownEventHandler      (ref Int16 button, ref Int16 Shift, ref float x, ref float y);
	[ComVisible(false)] public delegate void __GridWrapper_MouseEnterEventHandler     (int lRow, int lCol);
	[ComVisible(false)] public delegate void __GridWrapper_MouseExitEventHandler      (int lRow, int lCol);
	[ComVisible(false)] public delegate void __GridWrapper_MouseUpEventHandler        (ref Int16 button, ref Int16 Shift, ref float x, ref float y);
	[ComVisible(false)] public delegate void __GridWrapper_PreDeleteRowsEventHandler  (int lDeleteRow, ref bool bCancel);
	[ComVisible(false)] public delegate void __GridWrapper_RowSelectorClickEventHandler(int lRow);
	[ComVisible(false)] public delegate void __GridWrapper_SEButonClickEventHandler   (int lRow, int lCol);
	[ComVisible(false)] public delegate void __GridWrapper_SelChangedEventHandler     (int lRow); 
    
    /// <summary>
    /// With ComImport and InterfaceIsIDispatch, calls go through IDispatch using each method's
    /// DispId. The GUID and the DispIds, not the order of declaration, must match the COM object.
    /// FNonExtensible and FHidden mark the interface as fixed and hidden in the type library.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("274E76B6-8938-4589-802D-DF4652A2BD21")] 
    public interface __GridWrapper
	{
		/// <summary>
		/// DispIds run 1 to 24 in declaration order with none skipped.
		/// </summary>
		[DispId(1)]
		void AfterDeletion(int lNumRowsDeleted);
        
		[DispId(2)]
		void AfterSort(int lColBeingSorted);
        
		[DispId(3)]
		void BeforeSort(int lColBeingSorted);
        
		[DispId(4)]
		void CellClick(int lRow, int lCol, [MarshalAs(UnmanagedType.BStr)] string sText);
        
		[DispId(5)]
		void CellGotFocus(int lRow, int lCol, [MarshalAs(UnmanagedType.BStr)] string sContents);
        
		[DispId(6)]
		void CellLostFocus(int lRow, int lCol, [MarshalAs(UnmanagedType.BStr)] string sContents, ref bool bCancel);
        
		[DispId(7)]
		void CellSelChanged(int lRow, int lCol, int lPreviousRow, int lPreviousCol);
        
		[DispId(8)]
		void CheckBoxClick(int lRow, int lCol, [MarshalAs(UnmanagedType.BStr)] string sText);
        
		[DispId(9)]
		void Click(int lRow, int lCol);
        
		[DispId(10)]
		void DoubleClick(int lRow, int lCol);

		[DispId(11)]
		void EditKeyDown(int lRow, int lCol, ref Int16 KeyCode, ref Int16 Shift);

		[DispId(12)]
		void EditKeyPress(ref Int16 KeyAscii);

		[DispId(13)]
		void EditKeyUp(int lRow, int lCol, ref Int16 KeyCode, ref Int16 Shift);

		/// <summary>
		/// The one grid method whose only argument is by reference.
		/// </summary>
		[DispId(14)]
		void HeaderClick(ref int lCol);

		[DispId(15)]
		void KeyDown(ref Int16 KeyCode, ref Int16 Shift);

		[DispId(16)]
		void KeyUp(ref Int16 KeyCode, ref Int16 Shift);

		[DispId(17)]
		void MouseDown(ref Int16 button, ref Int16 Shift, ref float x, ref float y);

		[DispId(18)]
		void MouseEnter(int lRow, int lCol);

		[DispId(19)]
		void MouseExit(int lRow, int lCol);

		[DispId(20)]
		void MouseUp(ref Int16 button, ref Int16 Shift, ref float x, ref float y);

		/// <summary>
		/// Gets a single row index, while AfterDeletion gets a count of rows.
		/// </summary>
		[DispId(21)]
		void PreDeleteRows(int lDeleteRow, ref bool bCancel);
        
		[DispId(22)]
		void RowSelectorClick(int lRow);
        
		[DispId(23)]
		void SelChanged(int lRow);

		[DispId(24)]
		void SEButonClick(int lRow, int lCol); 
	}
    /////////////////////////	
    // SEditWrapper Interface
    /////////////////////////	

    [ComVisible(false)] public delegate void __SEditWrapper_ButtonClickEventHandler        (int lbutton);
    /// <summary>
    /// lSEButton identifies the button, and the remaining arguments have the same shape as the
    /// grid's MouseDown.
    /// </summary>
    [ComVisible(false)] public delegate void __SEditWrapper_ButtonMouseDownEventHandler    (int lSEButton, ref Int16 button, ref Int16 Shift, ref float x, ref float y);
    [ComVisible(false)] public delegate void __SEditWrapper_ButtonMouseUpEventHandler      (int lSEButton, ref Int16 button, ref Int16 Shift, ref float x, ref float y);
    [ComVisible(false)] public delegate void __SEditWrapper_CalculatorCloseUpEventHandler  (bool UserCanceled, [MarshalAs(UnmanagedType.BStr)] string ReadoutText);
    [ComVisible(false)] public delegate void __SEditWrapper_CalendarCloseUpEventHandler    (bool UserCanceled, int YearValue, int MonthValue, int DayValue);
    [ComVisible(false)] public delegate void __SEditWrapper_ChangeEventHandler();
    /// <summary>
    /// ReadoutText is a BSTR passed by reference, so the handler can set the text it hands back.
    /// </summary>
    [ComVisible(false)] public delegate void __SEditWrapper_InitCalculatorPropsEventHandler([MarshalAs(UnmanagedType.BStr)] ref string ReadoutText);
    [ComVisible(false)] public delegate void __SEditWrapper_InitCalendarPropsEventHandler  (ref bool UseTodaysDate, ref int YearValue, ref int MonthValue, ref int DayValue);
    [ComVisible(false)] public delegate void __SEditWrapper_KeyDownEventHandler            (ref Int16 KeyCode, ref Int16 Shift);
    [ComVisible(false)] public delegate void __SEditWrapper_KeyPressEventHandler           (ref Int16 KeyAscii);
    [ComVisible(false)] public delegate void __SEditWrapper_KeyUpEventHandler              (ref Int16 KeyCode, ref Int16 Shift);
    [ComVisible(false)] public delegate void __SEditWrapper_ctlGotFocusEventHandler();
    [ComVisible(false)] public delegate void __SEditWrapper_ctlLostFocusEventHandler();

    /// <summary>
    /// Same IDispatch-only layout as __GridWrapper, with DispIds 1 to 13 matched by number.
    /// </summary>
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible)]
    [Guid("720305C0-3192-429F-A4B5-4447DE3A8FA7")]
    public interface __SEditWrapper
    {
        [DispId(1)]
        void ButtonClick(int lbutton); 

        [DispId(2)]
        void Change();
        
        [DispId(3)]
        void KeyDown(ref Int16 KeyCode, ref Int16 Shift);
        
        [DispId(4)]
        void KeyPress(ref Int16 KeyAscii);
        
        [DispId(5)]
        void KeyUp(ref Int16 KeyCode, ref Int16 Shift);

        /// <summary>
        /// The two Init methods take ref arguments so the receiver can supply starting values. The
        /// CloseUp methods get their values by value, together with UserCanceled.
        /// </summary>
        [DispId(6)]
        void InitCalculatorProps([MarshalAs(UnmanagedType.BStr)] ref string ReadoutText);

        [DispId(7)]
        void CalculatorCloseUp(bool UserCanceled, [MarshalAs(UnmanagedType.BStr)] string ReadoutText);

        [DispId(8)]
        void InitCalendarProps(ref bool UseTodaysDate, ref int YearValue, ref int MonthValue, ref int DayValue);

        [DispId(9)]
        void CalendarCloseUp(bool UserCanceled, int YearValue, int MonthValue, int DayValue);

        [DispId(10)]
        void ButtonMouseDown(int lSEButton, ref Int16 button, ref Int16 Shift, ref float x, ref float y);

        [DispId(11)]
        void ButtonMouseUp(int lSEButton, ref Int16 button, ref Int16 Shift, ref float x, ref float y);

        /// <summary>
        /// DispId 12 is ctlLostFocus and 13 is ctlGotFocus, while the delegates list them the other
        /// way round. This is harmless because dispatch goes by DispId.
        /// </summary>
        [DispId(12)]
        void ctlLostFocus();

        [DispId(13)]
        void ctlGotFocus();
    }

}
