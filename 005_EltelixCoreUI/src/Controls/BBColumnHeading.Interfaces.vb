' Defines the column heading contract for list controls. It covers style flags for what may be
' done with a column, a sort state, width and visibility kept alongside their defaults, and saving
' and restoring those settings in a UserIni under a collection name. The collection interface adds
' resetting and initializing the defaults of all columns and saving or restoring them together.
Imports System
Imports System.Collections

Imports Eltelix.CoreUI.Controls


Namespace Controls
#Region " Enums and Structures to encapsulate from public usage"

#End Region

#Region " Public Key Enumerations "

	''' <summary>
	''' Each capability is a separate bit, so capabilities combine with Or and are tested with And.
	''' </summary>
	Public Enum EBBColumnHeadingStyles
		CanSort = 1 '(CanSort)
		CanResize = 2 '(CanSort * 2)
		CanMove = 4 '(CanResize * 2)
		CanHide = 8 '(CanMove * 2)
		CanShow = 16
		CanRename = 32 '(CanShow * 2)

		''' <summary>
		''' StandardColumn is 1+2+4+8+16 = 31, every capability except CanRename. NoSort drops
		''' CanSort (1) to give 30, and NoHide drops CanHide (8) to give 23.
		''' </summary>
		StandardColumn = (EBBColumnHeadingStyles.CanHide Or EBBColumnHeadingStyles.CanMove Or EBBColumnHeadingStyles.CanResize Or EBBColumnHeadingStyles.CanShow Or EBBColumnHeadingStyles.CanSort)
		StandardColumnNoSort = (EBBColumnHeadingStyles.CanHide Or EBBColumnHeadingStyles.CanMove Or EBBColumnHeadingStyles.CanResize Or EBBColumnHeadingStyles.CanShow)
		StandardColumnNoHide = (EBBColumnHeadingStyles.CanMove Or EBBColumnHeadingStyles.CanResize Or EBBColumnHeadingStyles.CanShow Or EBBColumnHeadingStyles.CanSort)
	End Enum

	Public Enum EBBColumnSortStates
		None = 0
		Ascending = 1
		Descending = 2
	End Enum
#End Region

#Region " Interfaces "

	Public Interface IBBColumnHeading

#Region " Public Interfaces "

		ReadOnly Property Style() As EBBColumnHeadingStyles

		ReadOnly Property ID() As String
		Function Key() As String
		ReadOnly Property Name() As Object

		Property UserName() As Object

		''' <summary>
		''' The current width and visibility are settable, while their default counterparts are
		''' read-only.
		''' </summary>
		Property Width() As Integer
		ReadOnly Property DefaultWidth() As Integer

		Property Visible() As Boolean
		ReadOnly Property DefaultVisible() As Boolean

		Property SortState() As EBBColumnSortStates

		ReadOnly Property Index() As Integer

		Property Sequence() As Integer

#End Region

#Region " Public Methods "

		''' <summary>
		''' Sets a heading's ID, name, style, defaults, index and sequence in one call.
		''' </summary>
		Sub SetSettings(ByVal ID As String, _
										ByVal Name As Object, _
										ByVal Style As EBBColumnHeadingStyles, _
										ByVal DefaultWidth As Integer, _
										ByVal DefaultVisible As Boolean, _
										ByVal Index As Integer, _
										ByVal Sequence As Integer)

		''' <summary>
		''' Read and write the heading's settings in the given UserIni, grouped under
		''' CollectionName.
		''' </summary>
		Sub RestoreFromRegistry(ByVal oINI As Eltelix.Core.Settings.UserIni, ByVal CollectionName As String)
		Sub SaveToRegistry(ByVal oINI As Eltelix.Core.Settings.UserIni, ByVal CollectionName As String)

#End Region

	End Interface

	Public Interface IBBColumnHeadingCollection
		Inherits ICollection
#Region " Implemented Interfaces "

#Region " Public Methods "
		Sub ResetColumnsToDefaults()

		Sub InitializeColumnDefaults()

		Sub RestoreFromRegistry(ByVal oINI As Eltelix.Core.Settings.UserIni, ByVal CollectionName As String)
		Sub SaveToRegistry(ByVal oINI As Eltelix.Core.Settings.UserIni, ByVal CollectionName As String)
#End Region

#End Region
	End Interface

#End Region

End Namespace
