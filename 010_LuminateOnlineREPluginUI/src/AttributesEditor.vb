' Shows a gift's attributes in an editable grid and turns the edited rows back into attribute
' records. LoadForm builds the visible columns and, when a gift is set, adds one row per
' attribute, choosing each value cell's editor from the attribute's data type as looked up through
' an attribute type server opened on the Plugin's session context. Reading Gift with the flag set
' rebuilds the gift's Attributes from the rows whose Process box is checked. Plugin and Gift must
' therefore be set before LoadForm, and the grid must still exist when the flag is used.
' ReleaseControl clears, removes and disposes the grid.
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.BBInterfaces
<System.CLSCompliant(False)>
Public Class AttributesEditor

    ''' <summary>
    ''' Grid column indexes start at 1. AttributeTypeID is a fourth column that SetupGrid does not
    ''' add; it is filled by the fourth element of each row array in LoadGrid and read back by
    ''' GetAttributeData.
    ''' </summary>
    Private Enum EGridColumns
        Process = 1
        Type = 2
        Value = 3
        AttributeTypeID = 4
    End Enum

    Public Plugin As Plugin

    Private moGift As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation

    Private msDisplayName As String
    ''' <summary>
    ''' When bGetNewAttributeValues is True, the getter replaces the stored gift's Attributes with
    ''' the checked grid rows before returning it. With the default False, the gift is returned
    ''' unchanged.
    ''' </summary>
    Property Gift(Optional ByVal bGetNewAttributeValues As Boolean = False) As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation
        Get
            If bGetNewAttributeValues Then
                moGift.Attributes = GetAttributeData()
            End If
            Return moGift
        End Get
        Set(ByVal Value As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation)
            moGift = Value
        End Set
    End Property

    Property DisplayName() As String
        Get
            Return msDisplayName
        End Get
        Set(ByVal Value As String)
            msDisplayName = Value
        End Set
    End Property

    Public Sub LoadForm()
        SetupGrid()
        If Not moGift Is Nothing Then
            LoadGrid(moGift.Attributes)
        End If
    End Sub

#Region " Grid "
    Private Sub SetupGrid()
        With GridAttributes
            .SetReDraw = False
            .AddColumn("Process?", 75, LO_SCWrap.sgColTypes.CHECK, LO_SCWrap.colAligns.CENTER)
            .AddColumn("Type", 175, LO_SCWrap.sgColTypes.LABEL, LO_SCWrap.colAligns.LEFT)
            .AddColumn("Value", 160, LO_SCWrap.sgColTypes.EDIT, LO_SCWrap.colAligns.LEFT)
            .SetColumnLockStatus(2, LO_SCWrap.lockStatuses.UNLOCKED)
            .AllowColumnSizing = True
            .SetReDraw = True
        End With
    End Sub
    Private Sub LoadGrid(ByVal oAttrs() As Eltelix.WebServices.Adapter.RE.LO.Data.AttributeInformation)
        Dim o() As Object
        Dim oAT As CAttributeTypeServer
        If Not oAttrs Is Nothing Then
            oAT = Nothing
            Try
                oAT = New CAttributeTypeServer
                oAT.Init(Plugin.SessionContext)
                For Each oAttribute As Eltelix.WebServices.Adapter.RE.LO.Data.AttributeInformation In oAttrs
                    ' The Process column gets -1, which is VB's True value, so CBool in
                    ' GetAttributeData reads a row nobody has touched as checked. The row array
                    ' then holds the type description, the stored data and the type ID.
                    o = New Object() {-1, oAT.GetAttributeTypeDescription(oAttribute.AttributeTypeID), oAttribute.Data, oAttribute.AttributeTypeID}
                    GridAttributes.AddRow(o)
                    ' RowCount is the 1-based index of the row just added. A data type that
                    ' matches no case keeps the Value column's default EDIT cell with the data
                    ' taken from the row array.
                    Select Case oAT.GetAttributeDataType(oAttribute.AttributeTypeID)
                        Case bbAttributeTypes.bbATYP_BOOLEAN
                            GridAttributes.CellType(GridAttributes.RowCount, EGridColumns.Value) = LO_SCWrap.sgColTypes.COMBO
                            ' Boolean attributes get a combo with a blank entry plus True and
                            ' False, so an unset value can stay empty.
                            GridAttributes.AddComboItemByCell(GridAttributes.RowCount, EGridColumns.Value, "", "")
                            GridAttributes.AddComboItemByCell(GridAttributes.RowCount, EGridColumns.Value, "True", "True")
                            GridAttributes.AddComboItemByCell(GridAttributes.RowCount, EGridColumns.Value, "False", "False")
                            GridAttributes.SetText(GridAttributes.RowCount, EGridColumns.Value, oAttribute.Data)
                        Case bbAttributeTypes.bbATYP_DATE, bbAttributeTypes.bbATYP_FUZZYDATE
                            GridAttributes.CellType(GridAttributes.RowCount, EGridColumns.Value) = LO_SCWrap.sgColTypes.DATE_COLUMN
                            GridAttributes.SetText(GridAttributes.RowCount, EGridColumns.Value, oAttribute.Data)
                        Case bbAttributeTypes.bbATYP_NUMBER, bbAttributeTypes.bbATYP_CURRENCY
                            GridAttributes.CellType(GridAttributes.RowCount, EGridColumns.Value) = LO_SCWrap.sgColTypes.NUMBER_COLUMN
                            GridAttributes.SetText(GridAttributes.RowCount, EGridColumns.Value, oAttribute.Data)
                        Case bbAttributeTypes.bbATYP_TABLE
                            ' For table attributes, a common-code object and a code tables server
                            ' are opened for this row only. They fill the combo from the attribute
                            ' type's code table, passing the negation of the user's sort-lookups
                            ' preference, and are closed once the text is set.
                            Dim oCC As New CCommonCode
                            oCC.Init(Plugin.SessionContext)

                            Dim oCTS As New CCodeTablesServer
                            oCTS.Init(Plugin.SessionContext)

                            GridAttributes.CellType(GridAttributes.RowCount, EGridColumns.Value) = LO_SCWrap.sgColTypes.TABLE_COMBO

                            GridAttributes.LoadSuperGridComboCellFromCodeTable(oCTS, _
                                                                    GridAttributes.RowCount, _
                                                                    EGridColumns.Value, _
                                                                    oAT.GetAttributeCodeTableID(oAttribute.AttributeTypeID), _
                                                                    Not oCC.Users_GetUserPref(EUSERFields.bbUEF_SORTLOOKUPS), _
                                                                    True)

                            GridAttributes.SetText(GridAttributes.RowCount, EGridColumns.Value, oAttribute.Data)

                            LateBoundCloseDown(oCC)
                            LateBoundCloseDown(oCTS)

                        Case bbAttributeTypes.bbATYP_TEXT
                            GridAttributes.CellType(GridAttributes.RowCount, EGridColumns.Value) = LO_SCWrap.sgColTypes.EDIT
                            GridAttributes.SetText(GridAttributes.RowCount, EGridColumns.Value, oAttribute.Data)
                    End Select
                Next
            Finally
                ' The attribute type server is closed in Finally, so it is released even if a
                ' lookup throws partway through the rows.
                LateBoundCloseDown(oAT)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Walks rows 1 to RowCount and builds one AttributeInformation for each row whose Process cell
    ''' converts to True, carrying that row's type ID and value. An empty grid, or a grid with no
    ''' checked rows, gives an empty array rather than Nothing.
    ''' </summary>
    Private Function GetAttributeData() As Eltelix.WebServices.Adapter.RE.LO.Data.AttributeInformation()
        Dim olstAttributeData As List(Of Eltelix.WebServices.Adapter.RE.LO.Data.AttributeInformation)
        olstAttributeData = New List(Of Eltelix.WebServices.Adapter.RE.LO.Data.AttributeInformation)
        With GridAttributes
            For i As Integer = 1 To .RowCount
                If CBool(.getText(i, EGridColumns.Process)) = True Then
                    Dim oAttribute As New Eltelix.WebServices.Adapter.RE.LO.Data.AttributeInformation
                    oAttribute.AttributeTypeID = CInt(.getText(i, EGridColumns.AttributeTypeID))
                    Dim sData As String = .getText(i, EGridColumns.Value)
                    ' Values longer than 255 characters are cut to their first 255; for example, a
                    ' 300-character entry keeps characters 1 to 255.
                    If sData.Length > 255 Then
                        sData = sData.Substring(0, 255)
                    End If
                    oAttribute.Data = sData
                    olstAttributeData.Add(oAttribute)
                End If
            Next
        End With

        Return olstAttributeData.ToArray
    End Function
#End Region

    Public Sub ReleaseControl()
        FreeGrid()
    End Sub
    ''' <summary>
    ''' GridAttributes is set to Nothing through a local copy before the old control is cleared and
    ''' disposed, so a second call finds Nothing and does nothing.
    ''' </summary>
    Private Sub FreeGrid()
        Dim tGridAttributes As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        tGridAttributes = GridAttributes
        GridAttributes = Nothing
        If Not tGridAttributes Is Nothing Then
            tGridAttributes.Clear()
            Controls.Remove(tGridAttributes)
            tGridAttributes.Dispose()
        End If
    End Sub


End Class
