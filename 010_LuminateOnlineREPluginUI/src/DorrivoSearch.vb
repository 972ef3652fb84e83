' Runs a constituent lookup through the query server and turns the hits into a records collection.
' The constructor binds a query server, its query header and an empty SQL statement to the
' plugin's session. Search builds the query SQL, reads distinct IDs from the result dataset up to
' a cap, and stores them in miConstituentIDS. ConstituentRecords turns that array into an ID IN
' filter. Shared helpers add string or integer conditions to a CFilterFields collection, map
' EConstituentFieldsDorrivo values to query field IDs, say which fields are searchable for a
' transaction type, and fetch display captions.
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.REQUEX
Imports Eltelix.PIA.RE7.ConstitData
Imports System.Text
Imports LuminateOnlineREPluginUI.ConstituentDataProvider

<CLSCompliant(False)> Public Class DorrivoSearch
    Implements IDisposable

    Private moSC As IBBSessionContext
    ''' <summary>
    ''' IDs found by the last Search. It is Nothing until Search runs and an empty array when the
    ''' dataset had no rows; ConstituentRecords reads it.
    ''' </summary>
    Private miConstituentIDS() As Integer

    Private Const sudFlagOpenNow As Integer = &H1000
    ''' <summary>
    ''' Cap on unique IDs that Search keeps when miMaxResults is zero or negative.
    ''' </summary>
    Const DEFAULT_MAX_RESULTS As Integer = 100
    Private _SQLStatement As CSqlStmt
    Private moQueryServer As CQueryServer
    Private moQHeader As CQueryHeader
    Private miMaxResults As Integer
    Private mQueryType As bbQueryTypes = bbQueryTypes.bbQTReadsByName
    Private mQueryFormat As EQFormats = EQFormats.eqfToolbarPhrase
    ''' <summary>
    ''' Each read builds and initialises a new CRecords from the current ID list, or returns Nothing
    ''' when there are no IDs.
    ''' </summary>
    Public ReadOnly Property ConstituentRecords As CRecords
        Get
            Return GetConstituentRecords()
        End Get
    End Property

    Public Property SQLStatement() As CSqlStmt
        Get
            Return _SQLStatement
        End Get
        Set(ByVal value As CSqlStmt)
            _SQLStatement = value
        End Set
    End Property

    ''' <summary>
    ''' Initialises the query server and SQL statement against the plugin's session, and clears the
    ''' statement's select and sort fields so the query starts with none. The query header is taken
    ''' from the server, so the type and format Search sets on it apply to that server's query
    ''' build.
    ''' </summary>
    Public Sub New(ByVal oPlugin As Plugin)
        moSC = oPlugin.SessionContext
        moQueryServer = New CQueryServer
        CType(moQueryServer, _CQueryServer).Init(moSC)
        moQHeader = CType(CType(moQueryServer, IBBQueryServer).QueryHeader, CQueryHeader)
        SQLStatement = New CSqlStmt
        CType(SQLStatement, _CSqlStmt).Init(moSC, False)
        CType(CType(SQLStatement, _CSqlStmt).SelectFields, _CSelectFields).Clear()
        CType(CType(SQLStatement, _CSqlStmt).SortFields, _CSortFields).Clear()
    End Sub

    ''' <summary>
    ''' Joins the positive IDs with commas into an ID IN filter and passes it to CRecords.Init with
    ''' the TopView_RecordOrd_NameCls view. For example, {12, 0, 40} gives " ID IN (12, 40)".
    ''' Returns Nothing when the array is Nothing or empty.
    ''' </summary>
    Private Function GetConstituentRecords() As CRecords
        Dim records As CRecords = Nothing

        If Me.miConstituentIDS IsNot Nothing AndAlso Me.miConstituentIDS.Length > 0 Then
            Dim sConstituentIDS As New StringBuilder()
            For Each id In miConstituentIDS
                If id > 0 Then
                    If sConstituentIDS.Length > 0 Then
                        sConstituentIDS.Append(", ")
                    End If
                    sConstituentIDS.Append(id)
                End If
            Next
            Dim sFiter As String = String.Format(" ID IN ({0})", sConstituentIDS.ToString())
            records = New CRecords
            CType(records, _CRecords).Init(Me.moSC, TopViewFilter_Record.TopView_RecordOrd_NameCls, sFiter, True)
        End If
        Return records
    End Function

    ''' <summary>
    ''' Sets the header's query type and format, builds the SQL, and opens the result dataset. It
    ''' then collects IDs from the first field until the rows run out or the cap is reached. The
    ''' dataset is closed on both branches.
    ''' </summary>
    Public Sub Search()
        moQHeader.QueryType = mQueryType
        moQHeader.QueryFormat = mQueryFormat

        ' SuperData returns an Object, so DataSets.Add, Eof, FastFields, MoveNext2 and CloseDS
        ' below are late-bound calls resolved at run time.
        Dim DateSerialSetup As Object = moSC.SuperData("DateSerial")
        Dim sNewQueryNamespace As String = String.Empty
        ' ==========================================================================
        ' The command below writes the select clause for the SQL statement.
        ' * SelectFields have already bee added using IBBFilterFields.Add
        ' * The BuildUserSQL call builds the Where Clause from the filter fields. 
        ' ==========================================================================
        moQueryServer.BuildUserQuerySQL(Me.SQLStatement, moQHeader, sNewQueryNamespace, False, "")
        '==========================================================================
        '   Create an empty dataset to load results in to
        '==========================================================================
        Dim DataSet As Object = DateSerialSetup.DataSets.Add(sNewQueryNamespace, sudFlagOpenNow)
        '=================================================================================
        'Execute the queries
        'Strip out duplicate id numbers 
        'because some records return more than once when they have multiple addresses
        '=================================================================================
        If (DataSet Is Nothing) OrElse DataSet.Eof Then
            ' Setting an empty array rather than leaving the old one means a later
            ' ConstituentRecords read returns Nothing instead of records from an earlier search.
            miConstituentIDS = New Integer() {}
        Else
            Dim resultIds As New List(Of Integer)()
            ' lprev starts at 0, so a first row whose ID is 0 is skipped.
            Dim lprev As Integer
            Dim lnext As Integer
            Dim lcount As Integer
            ' The cap is miMaxResults when positive, otherwise 100.
            Dim lmax As Integer = If(miMaxResults > 0, miMaxResults, DEFAULT_MAX_RESULTS)

            ' Do...Loop While reads the current row before the first MoveNext2; the Eof check
            ' above ensures that a row exists.
            Do
                lnext = DataSet.FastFields(0)
                ' Repeats are dropped whether or not they are back to back, so each ID is
                ' added only once.
                If lnext <> lprev AndAlso Not resultIds.Contains(lnext) Then
                    resultIds.Add(lnext)
                    If lmax > 0 Then
                        lcount += 1
                        ' Example with a cap of 2 and rows 7, 7, 9, 12: 7 is added, the second 7
                        ' is skipped, and 9 is added, making the count 2, so the loop exits before
                        ' 12 is read.
                        If lcount = lmax Then
                            Exit Do
                        End If
                    End If
                    lprev = lnext
                End If
            Loop While DataSet.MoveNext2()
            Me.miConstituentIDS = resultIds.ToArray()
        End If
        ' Reached from both branches, so the dataset opened above is closed even when it had no
        ' rows.
        If (Not DataSet Is Nothing) Then
            DataSet.CloseDS()
            DataSet = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Adds a condition only when s is non-empty and qfid is positive, so a QFID of 0 for an
    ''' unmapped field adds nothing. bBeginsWith picks bbSQLStartsWith over bbSQLEqualsBeginning;
    ''' compareType and the parenthesis flags pass straight through to CFilterFields.Add.
    ''' </summary>
    Public Shared Sub AddStringFld(ByVal ffs As CFilterFields, ByVal s As String, ByVal qfid As Integer, Optional ByVal bBeginsWith As Boolean = False, Optional ByVal compareType As ESQLCompare = ESQLCompare.eEquals, Optional ByVal leftParen As Boolean = False, Optional ByVal rightParen As Boolean = False)
        If Len(s) > 0 Then
            If qfid > 0 Then
                If bBeginsWith Then
                    ffs.Add(qfid, bbSQLOperators.bbSQLStartsWith, compareType, leftParen, rightParen, s)
                Else
                    ffs.Add(qfid, bbSQLOperators.bbSQLEqualsBeginning, compareType, leftParen, rightParen, (s))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds an equals condition only for a positive value, so zero or negative means no filter.
    ''' Unlike AddStringFld, qfid is not checked.
    ''' </summary>
    Public Shared Sub AddIntFld(ByVal ffs As CFilterFields, ByVal i As Integer, ByVal qfid As Integer)
        If i > 0 Then
            ffs.Add(qfid, bbSQLOperators.bbSQLEqualsBeginning, ESQLCompare.eEquals, False, False, i)
        End If
    End Sub

    ''' <summary>
    ''' Maps each listed field to its query field ID. Both suffix fields share one ID, and any field
    ''' not listed returns 0.
    ''' </summary>
    Public Overloads Shared Function QFID(ByVal eCrit As EConstituentFieldsDorrivo) As Integer

        Select Case eCrit
            Case EConstituentFieldsDorrivo.EFldPhoneOrEmail
                Return 13571
            Case EConstituentFieldsDorrivo.EFldBioBirthDate
                Return 752
            Case EConstituentFieldsDorrivo.EFldPreferredAddressLine1
                Return 859
            Case EConstituentFieldsDorrivo.EFldPreferredAddressCity
                Return 486
            Case EConstituentFieldsDorrivo.EFLDBioConstituentID
                Return 425
            Case EConstituentFieldsDorrivo.EFldPreferredAddressCountry
                Return 13529
            Case EConstituentFieldsDorrivo.EFldPreferredAddressCounty
                Return 13530
            Case EConstituentFieldsDorrivo.EFldBioFirstName
                Return 424
            Case EConstituentFieldsDorrivo.EFldBioGender
                Return 881
            Case EConstituentFieldsDorrivo.EFldBioLastName
                Return 422
            Case EConstituentFieldsDorrivo.EFldBioMaidenName
                Return 358
            Case EConstituentFieldsDorrivo.EFldBioMaritalStatus
                Return 755
            Case EConstituentFieldsDorrivo.EFldBioMiddleName
                Return 423
            Case EConstituentFieldsDorrivo.EFldBioNickname
                Return 370
            Case EConstituentFieldsDorrivo.EFldPreferredAddressNZCity
                Return 96638
            Case EConstituentFieldsDorrivo.EFldPreferredAddressNZSuburb
                Return 13535
            Case EConstituentFieldsDorrivo.EFldBusinessOrganizationName
                Return 90696
            Case EConstituentFieldsDorrivo.EFldBusinessCity
                Return 90714
            Case EConstituentFieldsDorrivo.EFldBusinessCountry
                Return 90716
            Case EConstituentFieldsDorrivo.EFldBusinessCounty
                Return 90717
            Case EConstituentFieldsDorrivo.EFldBusinessIndustry
                Return 90684
            Case EConstituentFieldsDorrivo.EFldBusinessNZCity
                Return 98882
            Case EConstituentFieldsDorrivo.EFldBusinessNZSuburb
                Return 90726
            Case EConstituentFieldsDorrivo.EFldBusinessPosition
                Return 90697
            Case EConstituentFieldsDorrivo.EFldBusinessProfession
                Return 94314
            Case EConstituentFieldsDorrivo.EFldBusinessState
                Return 90725
            Case EConstituentFieldsDorrivo.EFldBusinessZip
                Return 90730
            Case EConstituentFieldsDorrivo.EFldSpouseFirstName
                Return 89900
            Case EConstituentFieldsDorrivo.EFldSpouseMiddleName
                Return 89919
            Case EConstituentFieldsDorrivo.EFldSpouseLastName
                Return 89911
            Case EConstituentFieldsDorrivo.EFldSpouseTitle1
                Return 89941
            Case EConstituentFieldsDorrivo.EFldSpouseSuffix1
                Return 89936
            Case EConstituentFieldsDorrivo.EFldPreferredAddressState
                Return 791
            Case EConstituentFieldsDorrivo.EFldBioSuffix1, EConstituentFieldsDorrivo.EFldBioSuffix2
                Return 886
            Case EConstituentFieldsDorrivo.EFldPreferredAddressZip
                Return 484
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Scans ConstituentSearchFields when the transaction type is a ConstituentTransactionType,
    ''' otherwise NonConstituentSearchFields, and returns True on the first match.
    ''' </summary>
    Public Shared Function GetIsSearchField(ByVal iFldID As EConstituentFieldsDorrivo, ByVal transactionType As BuiltinTransactionType) As Boolean
        If TypeOf transactionType Is ConstituentTransactionType Then
            For Each fld In ConstituentSearchFields
                If iFldID = fld Then Return True
            Next
        Else
            For Each fld In NonConstituentSearchFields
                If iFldID = fld Then Return True
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Each read returns a new array, so changing a returned array does not affect later reads.
    ''' </summary>
    Public Shared ReadOnly Property NonConstituentSearchFields As EConstituentFieldsDorrivo()
        Get
            Return New EConstituentFieldsDorrivo() {EConstituentFieldsDorrivo.EFldBioFirstName, EConstituentFieldsDorrivo.EFldBioLastName, EConstituentFieldsDorrivo.EFldPreferredAddressLine1, EConstituentFieldsDorrivo.EFldPreferredAddressCity, EConstituentFieldsDorrivo.EFldPreferredAddressCountry, EConstituentFieldsDorrivo.EFldPreferredAddressState, EConstituentFieldsDorrivo.EFldPreferredAddressZip}
        End Get
    End Property

    ''' <summary>
    ''' Holds every non-constituent field plus birth date, gender, maiden, middle and nickname,
    ''' marital status, county and PhoneOrEmail.
    ''' </summary>
    Public Shared ReadOnly Property ConstituentSearchFields As EConstituentFieldsDorrivo()
        Get
            Return New EConstituentFieldsDorrivo() {EConstituentFieldsDorrivo.EFldBioFirstName, EConstituentFieldsDorrivo.EFldBioLastName, EConstituentFieldsDorrivo.EFldBioBirthDate, EConstituentFieldsDorrivo.EFldBioGender, EConstituentFieldsDorrivo.EFldBioMaidenName, EConstituentFieldsDorrivo.EFldBioMaritalStatus, EConstituentFieldsDorrivo.EFldBioMiddleName, EConstituentFieldsDorrivo.EFldBioNickname, EConstituentFieldsDorrivo.EFldPreferredAddressLine1, EConstituentFieldsDorrivo.EFldPreferredAddressCity, EConstituentFieldsDorrivo.EFldPreferredAddressCountry, EConstituentFieldsDorrivo.EFldPreferredAddressCounty, EConstituentFieldsDorrivo.EFldPreferredAddressState, EConstituentFieldsDorrivo.EFldPreferredAddressZip, EConstituentFieldsDorrivo.EFldPhoneOrEmail}
        End Get
    End Property

    ''' <summary>
    ''' Looks up the caption through a temporary CRecord. Biographical fields use the record's own
    ''' meta field and preferred-address fields use the address collection's meta field, both keyed
    ''' by GetRERecordIDFromDorrivoID. PhoneOrEmail has fixed text, and any other field gives an
    ''' empty string.
    ''' </summary>
    Public Shared Function SearchFieldCaption(ByVal oFld As EConstituentFieldsDorrivo, ByVal osc As IBBSessionContext) As String
        Dim sCap As String = String.Empty
        Dim oRec As CRecord = Nothing
        Try
            oRec = New CRecord
            oRec.Init(osc)

            Select Case oFld
                Case EConstituentFieldsDorrivo.EFldBioFirstName, EConstituentFieldsDorrivo.EFldBioMiddleName, EConstituentFieldsDorrivo.EFldBioLastName, EConstituentFieldsDorrivo.EFldBioNickname, EConstituentFieldsDorrivo.EFldBioMaidenName, EConstituentFieldsDorrivo.EFldBioGender, EConstituentFieldsDorrivo.EFldBioBirthDate, EConstituentFieldsDorrivo.EFldBioMaritalStatus, EConstituentFieldsDorrivo.EFLDBioConstituentID
                    sCap = CType(oRec, IBBMetaField).DisplayText(ConstituentDataProvider.GetRERecordIDFromDorrivoID(oFld, False))
                Case EConstituentFieldsDorrivo.EFldPreferredAddressCity, EConstituentFieldsDorrivo.EFldPreferredAddressState, EConstituentFieldsDorrivo.EFldPreferredAddressZip, EConstituentFieldsDorrivo.EFldPreferredAddressCounty, EConstituentFieldsDorrivo.EFldPreferredAddressCountry, EConstituentFieldsDorrivo.EFldPreferredAddressLine1, EConstituentFieldsDorrivo.EFldPreferredAddressNZCity, EConstituentFieldsDorrivo.EFldPreferredAddressNZSuburb
                    sCap = CType(oRec.Addresses, _CConstitAddresses).MetaField.DisplayText(ConstituentDataProvider.GetRERecordIDFromDorrivoID(oFld, False))
                Case EConstituentFieldsDorrivo.EFldPhoneOrEmail
                    sCap = "Any Phone or Email"
            End Select

        Finally
            ' A record that was created is closed down here even when Init or the lookup throws.
            If oRec IsNot Nothing Then
                oRec.CloseDown()
                oRec = Nothing
            End If
        End Try
        Return sCap
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' disposedValue makes repeated calls do nothing. Only a disposing call closes the query
        ' server and SQL statement and clears those fields.
        If Not Me.disposedValue Then
            If disposing Then
                If moQueryServer IsNot Nothing Then
                    CType(moQueryServer, _CQueryServer).CloseDown()
                    moQueryServer = Nothing
                End If
                If Me.SQLStatement IsNot Nothing Then
                    CType(Me.SQLStatement, _CSqlStmt).CloseDown()
                    Me.SQLStatement = Nothing
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
