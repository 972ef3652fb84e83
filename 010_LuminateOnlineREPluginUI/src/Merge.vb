Imports Eltelix.OpenAPI.Proxy.V1_0
Imports Eltelix.OpenAPI.Proxy.V1_0.DTO
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.SuperData7_2
Imports Eltelix.PIA.RE7.ConstitData
Imports LuminateOnlineREPluginUI.ConsProperties
Imports LuminateOnlineREPluginUI.Logging
Imports LuminatePluginBase
Imports Eltelix.PIA.RE7.RELibUI
Imports System.Text
Imports System.Xml

Public NotInheritable Class Merge
    Implements IBBLuminateMerge

    Private Enum AdminMergeCriteria
        amcBiographical = 1
        amcSpouse = 2
        amcContacts = 3
        amcAddressee_Salutation = 4
        amcEducation_Information = 5
        amcRelationships = 6
        amcAppeals = 7
        amcNotes = 8
        amcGifts = 9
        amcBank_Information = 10
        amcActions = 11
        amcMedia = 12
        amcAttributes = 13
        amcCanvassar_UK = 14
        amcSolicitor = 15
        amcHonor_Memorial_Information = 16
        amcVolunteer_Information = 17
        amcProspect_Information = 18
        amcMembership_Information = 19
        amcEvent_Information = 20
        amcFundRelationship = 21
        amcTaxDeclarations = 22
        amcUWAccount = 23
        amcUWAgency = 24
        amcRatings = 25
    End Enum
    ''' <summary>
    ''' Hidden so that every instance is built with a Plugin.
    ''' </summary>
    Private Sub New()
    End Sub

    Private _fromConstituentIsLinked As Boolean
    Private _toConstituentIsLinked As Boolean
    Private _haveCheckedFromLink As Boolean
    Private _haveCheckedToLink As Boolean
    Private _deleteFromRE As Boolean

    Public Sub New(ByVal plugin As Plugin, ByVal fromConstituentID As Integer, ByVal toConstituentID As Integer)
        Me.Plugin = plugin
        Me.FromConstituentID = fromConstituentID
        Me.ToConstituentID = toConstituentID
    End Sub

    ''' <summary>
    ''' A record passed as Nothing leaves its ID at 0. The linking query then skips that side, and
    ''' UpdateLuminateFieldsInRE falls back to the passed-in values.
    ''' </summary>
    Public Sub New(ByVal plugin As Plugin, ByVal fromConstituent As CRecord, ByVal toConstituent As CRecord)
        Me.Plugin = plugin
        If fromConstituent IsNot Nothing Then
            FromConstituentID = CInt(fromConstituent.Fields(ERECORDSFields.RECORDS_fld_ID))
        End If
        If toConstituent IsNot Nothing Then
            ToConstituentID = CInt(toConstituent.Fields(ERECORDSFields.RECORDS_fld_ID))
        End If
    End Sub

    ''' <summary>
    ''' Plugin is cleared after CloseDown, so a second call does nothing.
    ''' </summary>
    Public Sub Closedown() Implements IBBLuminateMergeMain.Closedown
        If Plugin IsNot Nothing Then
            Plugin.CloseDown(True)
            Plugin = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the From record is being deleted, when criteria is Nothing (all criteria),
    ''' or when the gifts criterion is among the selected items. Otherwise it returns False.
    ''' deleteConstit is kept for CleanupLinkdata.
    ''' </summary>
    Public Function CriteriaRequiresMergeInLO(ByVal criteria As Object, ByVal deleteConstit As Boolean) As Boolean Implements IBBLuminateMerge.CriteriaRequiresMergeInLO
        Dim requires As Boolean = deleteConstit
        _deleteFromRE = deleteConstit
        If (Not requires) Then
            If (criteria Is Nothing) Then
                'Nothing = select all criteria. We always want to merge in LO and control the criteria in merge/purge vs. using the default merge criteria
                requires = True
            Else

                'this is a collection of EAdminMergeCriteria objects
                For Each crit In DirectCast(criteria, System.Collections.IEnumerable)
                    ' Only amcGifts (9) is checked. Every other selected criterion leaves the
                    ' result False.
                    If crit = AdminMergeCriteria.amcGifts Then
                        'gift selected in criteria
                        requires = True
                        Exit For
                    End If
                Next
            End If
        End If

        Return requires
    End Function

    Public Function PrepareForMerge() As Boolean Implements IBBLuminateMergeMain.PrepareForMerge
        Dim validConnection As Boolean = Me.TestConnection()

        ' The From constituent is loaded only when the connection test passed and it is not
        ' already set. The dialog result becomes the return value.
        If validConnection AndAlso (Me.FromConstituent Is Nothing) Then

            Dim init = New OpenApiProgress(
                Sub(onStatusChange, onStatusComplete)
                    onStatusChange("Preparing for merge...")
                    Dim mergeHelper = New MergeConstituentHelper(Plugin, PluginContext)

                    If Me.FromConstituent Is Nothing Then Me.FromConstituent = mergeHelper.GetMergeConstituent(Me.FromConstituentID, False)
                    If Me.FromConstituent Is Nothing Then
                        onStatusComplete("Unable to retrieve constituent information. If the problem persists, contact your system administrator.", False)
                        Return
                    End If

                    Me.FromConstituent.ConstituentType = MergeConstituentType.unconfirmed
                End Sub)
            Using progress = New ProgressForm(init)
                If Me.Plugin.SessionContext IsNot Nothing Then
                    progress.Title = Me.Plugin.SessionContext.MsgBoxCaption
                Else
                    progress.Title = PluginContext.MsgBoxCaption
                End If
                validConnection = progress.ShowDialog() = DialogResult.OK
            End Using
        End If

        Return validConnection
    End Function

    ''' <summary>
    ''' Any failure, including opening the connection, is discarded so that logging never stops the
    ''' merge. Values go in as parameters.
    ''' </summary>
    Private Sub InsertMergeRecordLog(ByVal message As String, ByVal type As Integer)
        Try
            Dim strMsg As String
            strMsg = "insert into LuminateLog( DateModified, Message, Type ) values( GetDate(), @Message, @Type )"
            Dim sqlAccess As REDataBaseAccess = New REDataBaseAccess(Me.Plugin.SessionContext)
            sqlAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Using conn = sqlAccess.SQLConnection
                Using command = conn.CreateCommand()
                    command.CommandType = CommandType.Text
                    command.CommandText = strMsg
                    command.Parameters.AddWithValue("@Message", message)
                    command.Parameters.AddWithValue("@Type", type)
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception

        End Try

    End Sub

    Public Sub MergeConstituentsInLuminateOnline() Implements IBBLuminateMergeMain.MergeConstituentsInLuminateOnline
        If Plugin.Options Is Nothing Then
            'this should already have been handled because the TestConnection() is called first. But, we'll leave
            'this code just in case we get here via some entrypoint that doesn't test the connection first
            Plugin.LoadOptions()
        End If

        Dim init = New OpenApiProgress(
            Sub(onStatusChange, onStatusComplete)
                onStatusChange("Merging in Luminate Online...")

                Dim handler = New MergeConstituentHelper(Me.Plugin)
                handler.OriginalLuminateEmailAddress = Me.OriginalLuminateEmailAddress
                handler.OriginalREEmailAddress = Me.OriginalREEmailAddress
                handler.OriginalEmailStatus = Me.OriginalEmailStatus


                ' Constituents already set by PrepareForMerge or by the caller are reused rather
                ' than fetched again.
                If Me.FromConstituent Is Nothing Then Me.FromConstituent = handler.GetMergeConstituent(Me.FromConstituentID, False)
                If Me.ToConstituent Is Nothing Then Me.ToConstituent = handler.GetMergeConstituent(Me.ToConstituentID, True)

                If Me.FromConstituent Is Nothing OrElse Me.ToConstituent Is Nothing Then
                    onStatusComplete("Unable to retrieve constituent information. If the problem persists, contact your system administrator.", False)
                    Throw New LOMergeException("Unable to retrieve constituent information. If the problem persists, contact your system administrator.")
                End If

                Me.FromConstituent.ConstituentType = MergeConstituentType.unconfirmed
                Me.ToConstituent.ConstituentType = MergeConstituentType.confirmed

                Dim request = New MergeConstituentsRequest()
                request.Constituent = New MergeConstituent() {Me.FromConstituent, Me.ToConstituent}

                ' From is sent first as unconfirmed and To second as confirmed. The confirmed
                ' record is the one kept.
                Dim mergeResponse = Force.MergeConstituents.GetResponse(Me.Plugin.Options.ConvioAPIURL, Me.Plugin.Options.ConvioAPIKey, Me.Plugin.Options.ConvioAPIUsername, Me.Plugin.Options.ConvioAPIPassword, request)


                'its failed, then we need write record into log table for auditing
                Dim logMessage As String = String.Format("{0}: Constituent Merge: ", DateTime.Now.ToString("MM\/dd\/yy HH:mm"))
                logMessage = logMessage & "FromLumID:" & FromConstituent.ConvioId & ", " & "ToLumID:" & ToConstituent.ConvioId & ", " & "RecId:" & ToConstituent.MemberId
                ' A Nothing response counts as a failure. Both outcomes are logged with type 6
                ' before the method returns or throws.
                If mergeResponse Is Nothing OrElse mergeResponse.Result <> MergeResult.success Then
                    InsertMergeRecordLog(logMessage & "[Failed]", 6)
                    onStatusComplete("Merge failed in Luminate Online. If the problem persists, contact your system administrator.", False)
                    ' The exception ends the work delegate. The dialog then returns a result other
                    ' than OK, which raises the outer LOMergeException.
                    Throw New LOMergeException("Merge failed in Luminate Online. If the problem persists, contact your system administrator.")
                Else
                    InsertMergeRecordLog(logMessage & "[Success]", 6)
                End If
            End Sub)
        Using progress = New ProgressForm(init)
            If Me.Plugin.SessionContext IsNot Nothing Then
                progress.Title = Me.Plugin.SessionContext.MsgBoxCaption
            Else
                progress.Title = Context.MsgBoxCaption
            End If

            If progress.ShowDialog() <> DialogResult.OK Then
                'show errors in _progress.StatusComplete
                Throw New LOMergeException("Unable to merge in Luminate Online.")
            End If
        End Using
    End Sub

    Public Sub UpdateLuminateFieldsInRE(ByVal Optional mergedInLuminate As Boolean = True) Implements IBBLuminateMergeMain.UpdateLuminateFieldsInRE
        ' Empty IDs and zero versions mean the kept record is linked only from data already in the
        ' database.
        UpdateLuminateFieldsInRE(String.Empty, 0, 0, String.Empty, mergedInLuminate)
    End Sub
    Public Sub UpdateLuminateFieldsInRE(ByVal fromLuminateID As String, ByVal fromREVersion As Integer, ByVal fromLOVersion As Integer, ByVal toLuminateID As String, ByVal Optional mergedInLuminate As Boolean = True) Implements IBBLuminateMergeMain.UpdateLuminateFieldsInRE
        Dim superData As CSuperData
        If Plugin.SessionContext IsNot Nothing Then
            superData = Plugin.SessionContext.SuperData(Plugin.SDLK1)
        Else
            superData = Context.SuperData(Plugin.SDLK1)
        End If

        ' We're going to do the following.
        ' A. Both constituents already exist in RE and Luminate so update both records.
        ' B. Neither constituent exists in RE so don't update RE record but update Luminate record. Do this by leaving this method and redownloading everything.
        ' C. RE record exists but kept Luminate record is not already there so update the RE record with the KEPT LuminateID.

        If FromConstituentIsLinked AndAlso ToConstituentIsLinked Then
            ' A
            Dim sql As String
            ' With no ID passed in, the value from GetConsID is inserted unquoted. A passed ID is
            ' quoted, with apostrophes doubled.
            If String.IsNullOrEmpty(toLuminateID) Then
                sql = "exec dbo.USP_LUMINATE_SETLUMINATEID @RECORDID = " & Me.ToConstituentID & ", @LUMINATEID = " & modPlugin.GetConsID(Me.ToConstituentID, Plugin)
            Else
                sql = "exec dbo.USP_LUMINATE_SETLUMINATEID @RECORDID = " & Me.ToConstituentID & ", @LUMINATEID = '" & toLuminateID.Replace("'", "''") & "'"
            End If
            superData.ExecuteSQLStatement(sql)
        ElseIf FromConstituentIsLinked Then
            ' C
            Dim data As String = Nothing
            Dim revision As Integer
            Dim loVersion As Integer

            ' REVersion is the version number in RE. LOVersion is what has been sent to Luminate Online. 
            ' If REVersion = LOVersion then we're in a steady state for these records and LO and RE are syncd
            ' If REVersion - LOVersion = 1 then the record is dirty MEANING we have changed something in RE we haven't sent up to LO or we've just sent 
            '    something up to LO via data. Change in a poll doesn't change the version numbers right now. May need to consider this???
            ' If REVersion - LOVersion > 1 something is wrong. We should never have 3 unsent messages for a single record in RE. We can't catch up from
            '    a back log nor can we be out of sync with LO.

            If FromConstituentID > 0 Then
                'this is the case of real merge. get old luminateid from database
                Dim sql As String = "select top 1 LuminateID, REVersion, LOVersion from dbo.LuminateRecord (nolock) where RecordID = " & FromConstituentID
                Dim ds = superData.DataSets.Add(sql)
                ds.OpenDataSet()
                ' The query returns at most one row. With no row, data stays Nothing and the kept
                ' record is left as it is.
                If Not ds.Eof Then
                    data = ds.FastFields(0)
                    revision = ds.FastFields(1)
                    loVersion = ds.FastFields(2)
                    ds.MoveLast()
                End If
                ds.closeDS()
            Else
                'merge into this the from row is already deleted at RE database., data from other source was pass in. 
                data = fromLuminateID
                revision = fromREVersion
                loVersion = fromLOVersion
            End If

            If Not String.IsNullOrEmpty(data) Then
                'set luminateid to to cons record
                Dim sql As String = "exec dbo.USP_LUMINATE_SETLUMINATEID @RECORDID = " & Me.ToConstituentID & ", @LUMINATEID = '" & data.Replace("'", "''") & "'"

                superData.ExecuteSQLStatement(sql)
                'increase REVersion by one since setluminateid will do that and it will force everything back down and onto LO again
                'no sense in this becuase LO already had stuff in here

                revision = revision + 1

                'update  revision without  launch a message. the next time poll will bring back everything and fire a message
                sql = "update dbo.LuminateRecord set REVersion = " & revision.ToString & ", LOVersion = " & loVersion.ToString & " where RecordID = " & Me.ToConstituentID _
                & " If EXISTS(select * from dbo.sysobjects where id = object_id(N'[dbo].[LuminateRecord_replication]') and OBJECTPROPERTY(id, N'IsUserTable') = 1) BEGIN Merge into dbo.LuminateRecord_replication AS target  using (select " & Me.ToConstituentID & " AS id) AS source " _
                & "ON target.id = source.id " _
                & "when matched then " _
                & "update set date_changed = getdate() " _
                & "when Not matched then " _
                & " insert (id, date_changed) values (source.id, getdate());End "
                superData.ExecuteSQLStatement(sql)
            End If
        End If

    End Sub

    Private Sub CheckConstituentLinking()
        ' The query returns 1 only when a LuminateRecord row exists with a LuminateID above 0.
        Dim sql As String = "select case when (select LuminateID from dbo.LuminateRecord (nolock) where RecordID={0} and LuminateID>0) is null then 0 else 1 end"
        Dim sessionContext As IBBSessionContext
        If Plugin.SessionContext IsNot Nothing Then
            sessionContext = Plugin.SessionContext
        Else
            sessionContext = Context
        End If

        ' Each side is queried at most once. An ID of 0 or less leaves its flag False and
        ' unchecked.
        If (Not Me._haveCheckedFromLink) AndAlso (Me.FromConstituentID > 0) Then
            _fromConstituentIsLinked = CBool(New REDataBaseAccess(sessionContext, RegRoot).ExecuteScalar(String.Format(sql, Me.FromConstituentID)))
            _haveCheckedFromLink = True
        End If

        If (Not Me._haveCheckedToLink) AndAlso (Me.ToConstituentID > 0) Then
            _toConstituentIsLinked = CBool(New REDataBaseAccess(sessionContext, RegRoot).ExecuteScalar(String.Format(sql, Me.ToConstituentID)))
            _haveCheckedToLink = True
        End If
    End Sub

    Public Sub CleanupLinkdata(ByVal destinationID As String, ByVal sourceID As String) Implements IBBLuminateMergeMain.CleanupLinkdata
        Dim superData As CSuperData
        If Plugin.SessionContext IsNot Nothing Then
            superData = Plugin.SessionContext.SuperData(Plugin.SDLK1)
        Else
            superData = Context.SuperData(Plugin.SDLK1)
        End If

        ' Pending gifts are rewritten only when CriteriaRequiresMergeInLO was last called with
        ' deleteConstit = True. It must run before this method for the flag to be set.
        If _deleteFromRE Then
            MergeUnProcessedGiftsInRE(superData)
        End If

        'clear alias,ignore return value
        Dim sql As String = String.Empty
        ' The alias is cleared only when both IDs are non-empty. Apostrophes are doubled because
        ' the IDs are embedded in the SQL text.
        If Not String.IsNullOrEmpty(destinationID) AndAlso Not String.IsNullOrEmpty(sourceID) Then
            sql = "exec dbo.USP_LUMINATE_CLEAR_ALIAS @SOURCEID = '" + sourceID.Replace("'", "''") + "', @DESTINATIONID = '" + destinationID.Replace("'", "''") + "'" + sql
            superData.ExecuteSQLStatement(sql)
        End If
    End Sub

    Private Sub MergeUnProcessedGiftsInRE(ByVal superDb As CSuperData)
        'Recordid will be updated at LuminateGroup process, convioid will not be update until Luminatetransaction process
        'RetrieveEncryptedData will get a copy of getRow instead of the actual row in side superdata loop
        Dim rows As Dictionary(Of String, String) = RetrieveEncryptedData(superDb)
        Dim reloEncryption As CyneVik.RELOEncryption = New LuminateOnlineREPluginUI.CyneVik.RELOEncryption()
        Dim sharedKey As String = reloEncryption.GetEncryptionKey(Me.Plugin.SessionContext)

        'go through all the rows with from guid
        For Each row As KeyValuePair(Of String, String) In rows
            Dim id As String = row.Key
            Dim transData As String = row.Value
            Dim needUpdate = False

            If Not String.IsNullOrEmpty(transData) Then

                'decrypt
                Dim decryptedData As String = Eltelix.WebServices.Adapter.RE.LO.Common.DecryptString(transData, sharedKey)
                ' The XML must use the urn:eltelix.RE7.XDATA namespace, or none of the XPath
                ' lookups below match.
                Dim transactionXml = New XmlDocument()
                transactionXml.LoadXml(decryptedData)

                Dim namespaceManager As XmlNamespaceManager = New XmlNamespaceManager(transactionXml.NameTable)
                namespaceManager.AddNamespace("x", "urn:eltelix.RE7.XDATA")

                ' Each path changes only its first matching LuminateID node. When none of the five
                ' paths match, needUpdate stays false and the row is not written.
                Dim lumNode As XmlNode = transactionXml.SelectSingleNode("/x:GiftTransaction/x:LuminateID/text()", namespaceManager)
                If lumNode IsNot Nothing Then
                    lumNode.Value = ToConstituent.ConvioId
                    needUpdate = True
                End If

                lumNode = transactionXml.SelectSingleNode("/x:LOCalendarEventRegistrationTransaction/x:LuminateID/text()", namespaceManager)
                If lumNode IsNot Nothing Then
                    lumNode.Value = ToConstituent.ConvioId
                    needUpdate = True
                End If

                lumNode = transactionXml.SelectSingleNode("/x:LOCalendarEventRegistrationTransaction/x:RegistrationFee/x:LuminateID/text()", namespaceManager)
                If lumNode IsNot Nothing Then
                    lumNode.Value = ToConstituent.ConvioId
                    needUpdate = True
                End If

                lumNode = transactionXml.SelectSingleNode("/x:TeamRaiserRegistrationTransaction/x:RegistrationFee/x:LuminateID/text()", namespaceManager)
                If lumNode IsNot Nothing Then
                    lumNode.Value = ToConstituent.ConvioId
                    needUpdate = True
                End If

                lumNode = transactionXml.SelectSingleNode("/x:TeamRaiserRegistrationTransaction/x:ExtraGift/x:LuminateID/text()", namespaceManager)
                If lumNode IsNot Nothing Then
                    lumNode.Value = ToConstituent.ConvioId
                    needUpdate = True
                End If


                'convert back to xml format
                Dim newGiftData As String = Eltelix.WebServices.Adapter.RE.LO.Common.EncryptString(transactionXml.OuterXml, sharedKey)
                Dim sql As StringBuilder = New StringBuilder()

                sql.Append("Update LT SET Data = ")
                sql.Append("'" + newGiftData.Replace("'", "''") + "'")

                sql.Append(", LT.RecordId = ")
                sql.Append(ToConstituent.MemberId)
                sql.Append(" , LT.OriginalLuminateID = ")
                ' ConvioId is appended without quotes, so the column comparison is numeric.
                sql.Append(ToConstituent.ConvioId)
                sql.Append(" , LT.LuminateId = ")
                sql.Append(ToConstituent.ConvioId)

                sql.Append(" from LuminateTransaction LT (nolock) ")
                sql.Append("INNER JOIN LuminateRecord LR (nolock) on LR.LuminateID = LT.LuminateID ")
                sql.Append("where LT.LuminateID = ")
                sql.Append(FromConstituent.ConvioId)
                sql.Append(" and LT.id = ")
                sql.Append(id)

                ' This filter repeats the one in RetrieveEncryptedData. A row that was processed,
                ' deleted or tied to an existing RECORDS row after it was read is therefore left
                ' unchanged.
                sql.Append(" and LT.ProcessedDate is null and LT.IsDeleted = 0 and LT.TransactionType <> 'DCEAFCC7-0290-488E-A194-953DE66D6AAB'")
                'also test not start sync yet
                sql.Append(" and (LT.RecordID = 0 or not exists (select ID from RECORDS (nolock) where ID = LT.RecordID))")

                ' A failed update is discarded and the loop moves on to the next row.
                Try
                    If needUpdate = True Then
                        superDb.ExecuteSQLStatement(sql.ToString())
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    Private Function RetrieveEncryptedData(ByVal superDb As CSuperData) As Dictionary(Of String, String)
        'this function copy not dealing with ds
        Dim rows = New Dictionary(Of String, String)
        Dim fromLuminateId As Integer

        ' Rows are read only when the From Luminate ID parses as an integer above 0. Otherwise the
        ' result is empty and no transaction is rewritten. The check also guarantees that the ID
        ' appended to the SQL below is a plain number.
        If (Integer.TryParse(FromConstituent.ConvioId, fromLuminateId) AndAlso fromLuminateId > 0) Then
            'go through all the rows with luminate id and get conv id away from another process.
            'need null check to prevent pull data when this is called in other event
            Dim sql As StringBuilder = New StringBuilder("select id, cast(cast(Data as varchar(MAX)) as text) as Data from dbo.LuminateTransaction LT (nolock) ")
            sql.Append("INNER JOIN LuminateRecord LR (nolock) on LR.LuminateID = LT.LuminateID ")
            sql.Append("where LT.LuminateID = ")
            sql.Append(FromConstituent.ConvioId)
            sql.Append(" and LT.ProcessedDate is null and LT.IsDeleted = 0 and LT.TransactionType <> 'DCEAFCC7-0290-488E-A194-953DE66D6AAB'")
            'also test not start sync yet
            sql.Append(" and (LT.RecordID = 0 or not exists (select ID from RECORDS (nolock) where ID = LT.RecordID))")

            Dim ds = superDb.DataSets.Add(sql.ToString)
            ds.OpenDataSet()
            Do
                Dim id = ds.FastFields(0)
                Dim Json = ds.FastFields(1)
                If id IsNot Nothing Then
                    rows.Add(id, Json)
                End If

            Loop While ds.MoveNext2
            ds.closeDS()
        End If

        Return rows
    End Function


    ''' <summary>
    ''' Every failure, including loading options, is discarded, so the merge carries on even if
    ''' nothing is marked dirty.
    ''' </summary>
    Public Sub DirtyConstituent(member_id As Integer) Implements IBBLuminateMerge.DirtyConstituent
        ' Dirty here during the merge so that the rest of the tables (i.e. RELO contact points) are processed with the new recordid.
        Try
            'set this up to get options
            If Plugin.Options Is Nothing Then
                Plugin.LoadOptions()
            End If
            ' A result of 0 means the Luminate lookup failed or found no user. In that case the RE
            ' row is marked dirty instead.
            Dim conid As Integer = GetConstituentId(member_id)
            If (conid > 0) Then
                Dim conids As List(Of Integer) = New List(Of Integer)()
                conids.Add(conid)
                Eltelix.OpenAPI.Proxy.V1_0.Constituent.DirtyConsById.GetResponse(Plugin.Options.ConvioAPIURL, Plugin.Options.ConvioAPIKey, Plugin.Options.ConvioAPIUsername, Plugin.Options.ConvioAPIPassword, True, conids)
            Else
                'Constituent with Luminate ID is not found, something brokend, set dirty flag will try to force everything 
                'back again. This should never happend
                DirtyConsInRE(member_id)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 on any exception or when no positive cons_id comes back.
    ''' </summary>
    Private Function GetConstituentId(ByVal member_id As Integer) As Integer
        Dim idtoreturn As Integer = 0
        Try
            'get luminate id of this constituent
            Dim constit = Eltelix.OpenAPI.Proxy.V1_0.Constituent.GetUser.GetResponse(Plugin.Options.ConvioAPIURL, Plugin.Options.ConvioAPIKey, Plugin.Options.ConvioAPIUsername, Plugin.Options.ConvioAPIPassword, CStr(member_id))
            If constit IsNot Nothing And constit.cons_id > 0 Then
                idtoreturn = constit.cons_id
            End If
        Catch ex As Exception

        End Try
        Return idtoreturn
    End Function

    Private Sub DirtyConsInRE(ByVal member_id As Integer)

        Try
            'Do not update DateModified to cause a whole section to full dump into LO again. 
            'Only update the fields we need. Most IF we put something in RE even though LO was the only thing that was currently updated?
            Dim sql As String = "update LuminateRecord set dirty=1, DateConfirmed=null, DateSent=null, Action= ( case when LuminateRecord.Action = 0 then 2 else LuminateRecord.Action end) , REVersion= REVersion+1 where recordid = " + member_id.ToString()

            Dim sqlAccess As REDataBaseAccess = New REDataBaseAccess(Me.Plugin.SessionContext)
            sqlAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Using conn = sqlAccess.SQLConnection
                Using command = conn.CreateCommand()
                    command.CommandType = CommandType.Text
                    command.CommandText = sql
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Private Function TestConnection() As Boolean
        Dim validConnection As Boolean = True
        Dim caption As String = String.Empty
        If Me.Plugin.SessionContext IsNot Nothing Then
            caption = Me.Plugin.SessionContext.MsgBoxCaption
        Else
            caption = Context.MsgBoxCaption
        End If
        'Make sure we are connected to Luminate Online with a non-null call
        Try
            If Plugin.Options Is Nothing Then
                Plugin.LoadOptions()
            End If
        Catch e As Exception
            Log.AddException(e, "1:" & e.Message & e.StackTrace, 0, TraceEventType.Error)
        End Try


        ' All four settings must be non-blank before any call is made. Otherwise the user is told
        ' and False is returned without a network call.
        If Plugin.Options Is Nothing OrElse String.IsNullOrWhiteSpace(Plugin.Options.ConvioAPIURL) OrElse String.IsNullOrWhiteSpace(Plugin.Options.ConvioAPIKey) OrElse _
                String.IsNullOrWhiteSpace(Plugin.Options.ConvioAPIUsername) OrElse String.IsNullOrWhiteSpace(Plugin.Options.ConvioAPIPassword) Then
            MsgBox("Connection to Luminate Online could not be established. The merge will be canceled." + vbNewLine + _
                "On the Luminate Online Options page, verify your username, password, URL, and API key are correct. If the problem persists, contact your system administrator.", MsgBoxStyle.Information, caption)
            validConnection = False
        Else
            Dim init = New OpenApiProgress(
                Sub(onStatusChange, onStatusComplete)
                    onStatusChange("Connecting to Luminate Online...")

                    ' A validity check on a fixed address serves only to prove that the API
                    ' answers. A Nothing or invalid response fails the connection.
                    Dim response = Eltelix.OpenAPI.Proxy.V1_0.Constituent.IsEmailValid.GetResponse(Plugin.Options.ConvioAPIURL, Plugin.Options.ConvioAPIKey, Plugin.Options.ConvioAPIUsername, Plugin.Options.ConvioAPIPassword, "test@mail.example")
                    If response Is Nothing OrElse response.valid = False Then

                        onStatusComplete("Connection to Luminate Online could not be established. The merge will be canceled." + vbNewLine + _
                                         "Verify that your site is up and running as expected.", False)
                    End If
                End Sub)

            Using progress = New ProgressForm(init)
                If Me.Plugin.SessionContext IsNot Nothing Then
                    progress.Title = Me.Plugin.SessionContext.MsgBoxCaption
                Else
                    progress.Title = Context.MsgBoxCaption
                End If
                validConnection = progress.ShowDialog() = DialogResult.OK
            End Using
        End If

        Return validConnection
    End Function

#Region " Properties "
    Private _FromConstituent As MergeConstituent
    Public Property FromConstituent() As MergeConstituent
        Get
            Return _FromConstituent
        End Get
        Set(value As MergeConstituent)
            _FromConstituent = value
        End Set
    End Property

    Private _ToConstituent As MergeConstituent
    Public Property ToConstituent() As MergeConstituent
        Get
            Return _ToConstituent
        End Get
        Set(value As MergeConstituent)
            _ToConstituent = value
        End Set
    End Property
    Public Property OriginalLuminateEmailAddress As String Implements IBBLuminateMergeMain.OriginalLuminateEmailAddress

    Public Property OriginalREEmailAddress As String Implements IBBLuminateMergeMain.OriginalREEmailAddress

    Public Property OriginalEmailStatus As String Implements IBBLuminateMergeMain.OriginalEmailStatus

    Private _Plugin As Plugin
    Private Property Plugin() As Plugin
        Get
            Return _Plugin
        End Get
        Set(value As Plugin)
            _Plugin = value
        End Set
    End Property

    Private _PluginContext As IBBSessionContext
    Private Property PluginContext As IBBSessionContext
        Get
            Return _PluginContext
        End Get
        Set(value As IBBSessionContext)
            _PluginContext = value
        End Set
    End Property

    Private Property _regRoot As String

    ''' <summary>
    ''' Context and PluginContext share one field, so setting either changes both.
    ''' </summary>
    Public Property Context As IBBSessionContext Implements IBBLuminateMainBase.Context
        Get
            Return PluginContext
        End Get
        Set(value As IBBSessionContext)
            PluginContext = value
        End Set
    End Property

    Public Property RegRoot As String Implements IBBLuminateMainBase.RegRoot
        Get
            Return _regRoot
        End Get
        Set(value As String)
            _regRoot = value
        End Set
    End Property

    Public Property FromConstituentID As Integer Implements IBBLuminateMergeMain.FromConstituentID
    Public Property OriginalUsername As String Implements IBBLuminateMergeMain.OriginalUsername

    Public Property FromConstituentIsLinked() As Boolean Implements IBBLuminateMerge.FromConstituentIsLinked
        Get
            If Not Me._haveCheckedFromLink Then
                CheckConstituentLinking()
            End If
            Return _fromConstituentIsLinked
        End Get
        Set(value As Boolean)
            ' Setting the value marks the From side as checked, so the database is never queried
            ' for it afterwards.
            Me._fromConstituentIsLinked = value
            _haveCheckedFromLink = True
        End Set
    End Property

    Public Property ToConstituentID As Integer Implements IBBLuminateMergeMain.ToConstituentID
    Public ReadOnly Property ToConstituentIsLinked() As Boolean Implements IBBLuminateMerge.ToConstituentIsLinked
        Get
            If Not Me._haveCheckedToLink Then
                CheckConstituentLinking()
            End If
            Return _toConstituentIsLinked
        End Get
    End Property
#End Region


End Class
