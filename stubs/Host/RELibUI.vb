' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.RELibUI: the host's screens
' the plug-in opens - the search screen (find a record, batch, event or query in the data and
' hand back its ID and object) and the record/batch screens (here a plain view of the rows; the bank screen edits the bank).
Imports System.Windows.Forms
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostStandIn

Namespace Eltelix.PIA.RE7.RELibUI

    ''' <summary>Shows a record or a batch.</summary>
    Public Class CMiscUI
        Implements IBBMiscUI

        Public Sub Init(sc As IBBSessionContext) Implements IBBMiscUI.Init
        End Sub

        Public Sub CloseDown() Implements IBBMiscUI.CloseDown
        End Sub

        Public Function ShowUIForDataObject(dataObjectType As bbDataObjConstants, id As Integer) As Boolean Implements IBBMiscUI.ShowUIForDataObject
            Dim sql = If(dataObjectType = bbDataObjConstants.dataObjBatchHeader,
                         "SELECT ROWNUM, COL, DATA FROM BATCHDATA WHERE BATCHHEADERID = @p0 ORDER BY ROWNUM, COL",
                         "SELECT * FROM RECORDS WHERE ID = @p0")
            Using f As New TableForm(dataObjectType.ToString() & " " & id, Function(filter) Host.Db.Query(sql, id), False, False)
                Return f.ShowDialog() = DialogResult.OK
            End Using
        End Function

        Public Function ShowUIForDataObjectO(dataObjectType As bbDataObjConstants, dataObject As IBBDataObject, Optional modal As Boolean = True, Optional parentHwnd As Integer = 0, Optional moveServer As IBBMoveServer = Nothing, Optional moveClient As IBBMoveClient = Nothing) As Boolean Implements IBBMiscUI.ShowUIForDataObjectO
            Dim o = CType(dataObject, HostStandIn.DataObject)
            If dataObjectType <> bbDataObjConstants.eBank Then Return ShowUIForDataObject(dataObjectType, o.RowID)
            ' The bank screen: its columns to edit; OK saves the bank.
            Dim cols = HostStandIn.DataObject.Columns(o.TableName).Where(Function(c) Not c.Equals(o.KeyColumn, StringComparison.OrdinalIgnoreCase)).ToList()
            Dim boxes = cols.Select(Function(c) New TextBox With {.Text = CStr(o.ValuesOf(c)), .Width = 250}).ToList()
            Using f As New Form With {.Text = o.TableName, .StartPosition = FormStartPosition.CenterParent, .AutoSize = True},
                  panel As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoSize = True}
                For i = 0 To cols.Count - 1
                    panel.Controls.Add(New Label With {.Text = cols(i), .AutoSize = True})
                    panel.Controls.Add(boxes(i))
                Next
                f.AcceptButton = New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
                panel.Controls.Add(CType(f.AcceptButton, Button))
                f.Controls.Add(panel)
                If f.ShowDialog() <> DialogResult.OK Then Return False
                For i = 0 To cols.Count - 1
                    o.ValuesOf(cols(i)) = If(boxes(i).Text = "", Nothing, boxes(i).Text)
                Next
            End Using
            o.Save()
            Return True
        End Function
    End Class

    Public Class CMiscUIClass
        Inherits CMiscUI
    End Class

    ''' <summary>The search screen: finds rows of the first search type added by name (or number),
    ''' starting from the KEY_NAME it is given, and hands back the one picked.</summary>
    <Runtime.InteropServices.ProgId("RE7.CSearchScreen")>
    Public Class CSearchScreen
        Implements IBBSearchScreen

        Private _sc As IBBSessionContext
        Private ReadOnly _types As New List(Of bbSearchTypes)
        Private ReadOnly _allowAddNew As New Dictionary(Of bbSearchTypes, Boolean)
        Private ReadOnly _custom As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private _selectedId As Integer
        Private _option As bbSearchScreenOption

        Public Sub Init(sc As IBBSessionContext) Implements IBBSearchScreen.Init
            _sc = sc
        End Sub

        Public Sub CloseDown() Implements IBBSearchScreen.CloseDown
            _sc = Nothing
        End Sub

        Public Property AllowAddNew(Optional searchType As bbSearchTypes = bbSearchTypes.SearchAll) As Boolean Implements IBBSearchScreen.AllowAddNew
            Get
                Return _allowAddNew.ContainsKey(searchType) AndAlso _allowAddNew(searchType)
            End Get
            Set(value As Boolean)
                _allowAddNew(searchType) = value
            End Set
        End Property

        Public Sub ClearSearchTypes() Implements IBBSearchScreen.ClearSearchTypes
            _types.Clear()
        End Sub

        Public Sub AddSearchType(searchType As bbSearchTypes) Implements IBBSearchScreen.AddSearchType
            _types.Add(searchType)
        End Sub

        Public Property DefaultSearchType As bbSearchTypes Implements IBBSearchScreen.DefaultSearchType
        Public Property LimitFlags As RecordFinderLimits Implements IBBSearchScreen.LimitFlags
        Public Property SearchOnLoad As Boolean Implements IBBSearchScreen.SearchOnLoad

        Public Property CustomProperty(name As String) As Object Implements IBBSearchScreen.CustomProperty
            Get
                Return If(_custom.ContainsKey(name), _custom(name), Nothing)
            End Get
            Set(value As Object)
                _custom(name) = value
            End Set
        End Property

        Private ReadOnly Property SearchType As bbSearchTypes
            Get
                Return If(DefaultSearchType <> 0, DefaultSearchType, If(_types.Count > 0, _types(0), bbSearchTypes.bbSTconstituent))
            End Get
        End Property

        ''' <summary>The rows the search type finds whose name (or number) starts with the filter.</summary>
        Private Function Find(filter As String) As DataTable
            Dim pattern = If(filter, "") & "%"
            Select Case SearchType
                Case bbSearchTypes.bbSearchTypeBatch
                    Return Host.Db.Query("SELECT BATCHID AS ID, BATCH_NUMBER, BATCH_TYPE FROM BATCHHEADER WHERE DELETED = 0 AND STATUS = 0 AND BATCH_NUMBER LIKE @p0 ORDER BY BATCHID", pattern)
                Case bbSearchTypes.bdxSpecialEvents
                    Return Host.Db.Query("SELECT ID, NAME FROM SPECIAL_EVENT WHERE NAME LIKE @p0 ORDER BY NAME", pattern)
                Case bbSearchTypes.BB_SEARCH_TYPE_CONSTITUENT_QUERY
                    Return Host.Db.Query("SELECT ID, QUERY_NAME FROM QUERIES WHERE QUERY_NAME LIKE @p0 ORDER BY QUERY_NAME", pattern)
                Case Else
                    Return Host.Db.Query("SELECT ID, FULL_NAME, CONSTITUENT_ID FROM RECORDS WHERE IS_CONSTITUENT <> 0" &
                                         If(SearchType = bbSearchTypes.bbSTindividual, " AND KEY_INDICATOR = 'I'", "") &
                                         " AND (FULL_NAME LIKE @p0 OR SORT_NAME LIKE @p0 OR CONSTITUENT_ID LIKE @p0) ORDER BY SORT_NAME", pattern)
            End Select
        End Function

        ''' <summary>True when a row was picked (or adding a new one was chosen).</summary>
        Public Function ShowSearchForm() As Boolean Implements IBBSearchScreen.ShowSearchForm
            _selectedId = 0
            _option = bbSearchScreenOption.bbSearchScreenOptionCancel
            Using f As New TableForm("Search", AddressOf Find, True, AllowAddNew(SearchType) OrElse AllowAddNew() OrElse (SearchType = bbSearchTypes.bbSTindividual AndAlso AllowAddNew(bbSearchTypes.bbSTconstituent)), CStr(CustomProperty("KEY_NAME")))
                If SearchOnLoad Then f.Search()
                If f.ShowDialog() <> DialogResult.OK Then Return False
                If f.AddNewChosen Then
                    _option = bbSearchScreenOption.bbSearchScreenOptionAddNew
                Else
                    _selectedId = f.SelectedID
                    _option = bbSearchScreenOption.Edit
                End If
            End Using
            Return True
        End Function

        Public ReadOnly Property SelectedOption As bbSearchScreenOption Implements IBBSearchScreen.SelectedOption
            Get
                Return _option
            End Get
        End Property

        Public ReadOnly Property SelectedID As Integer Implements IBBSearchScreen.SelectedID
            Get
                Return _selectedId
            End Get
        End Property

        ''' <summary>The picked row as the host object of its kind.</summary>
        Public ReadOnly Property SelectedDataObject As IBBDataObject Implements IBBSearchScreen.SelectedDataObject
            Get
                If _selectedId <= 0 Then Return Nothing
                Dim o As HostStandIn.DataObject
                Select Case SearchType
                    Case bbSearchTypes.bbSearchTypeBatch : o = New BatchData.CBatchHeader
                    Case bbSearchTypes.bdxSpecialEvents : o = New EventData.CSpecialEventClass
                    Case bbSearchTypes.BB_SEARCH_TYPE_CONSTITUENT_QUERY : o = New REQUEX.CQueryObject
                    Case Else : o = New ConstitData.CRecordClass
                End Select
                o.Init(_sc)
                o.Load(_selectedId)
                Return o
            End Get
        End Property
    End Class
End Namespace

Namespace HostStandIn
    ''' <summary>A plain window over rows: optionally a filter to search by, OK (pick the
    ''' selected row), Cancel and New.</summary>
    Friend Class TableForm
        Inherits Form

        Private ReadOnly _grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
        Private ReadOnly _filter As New TextBox With {.Dock = DockStyle.Fill}
        Private ReadOnly _load As Func(Of String, DataTable)

        Public Property AddNewChosen As Boolean

        Public Sub New(title As String, load As Func(Of String, DataTable), picking As Boolean, canAddNew As Boolean, Optional filter As String = Nothing)
            _load = load
            _filter.Text = filter
            Text = title
            Size = New Drawing.Size(600, 400)
            StartPosition = FormStartPosition.CenterParent
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            buttons.Controls.Add(ok)
            buttons.Controls.Add(New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel})
            If canAddNew Then
                Dim addNew As New Button With {.Text = "New", .DialogResult = DialogResult.OK}
                AddHandler addNew.Click, Sub() AddNewChosen = True
                buttons.Controls.Add(addNew)
            End If
            Controls.Add(_grid)
            If picking Then
                Dim top As New TableLayoutPanel With {.Dock = DockStyle.Top, .Height = 30, .ColumnCount = 2}
                Dim find As New Button With {.Text = "Find"}
                AddHandler find.Click, Sub() Search()
                top.Controls.Add(_filter)
                top.Controls.Add(find)
                Controls.Add(top)
                AcceptButton = find
            Else
                Search()
            End If
            Controls.Add(buttons)
            AddHandler _grid.CellDoubleClick, Sub() If picking Then DialogResult = DialogResult.OK
        End Sub

        Public Sub Search()
            _grid.DataSource = _load(_filter.Text)
        End Sub

        ''' <summary>The ID (first column) of the selected row, 0 when none.</summary>
        Public ReadOnly Property SelectedID As Integer
            Get
                If _grid.CurrentRow Is Nothing Then Return 0
                Return CInt(_grid.CurrentRow.Cells(0).Value)
            End Get
        End Property
    End Class
End Namespace
