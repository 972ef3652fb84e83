' Lets a user match a tribute submitted online to an honor/memorial constituent record and to one
' of that record's tributes and acknowledgees, then writes the chosen IDs back into the shared
' Tribute object. Loading fills the form from Tribute, loads the record, fills the tribute combo,
' and shows the acknowledgee or linked relationship. The lookup button or F6/F7 lets the user
' search for a record or open the loaded one; either way the combo is rebuilt. OK confirms the
' tribute, adding one to the record when needed, and sets the acknowledgee flags.
' AddTributeAcknowledgee then resolves or creates the acknowledgee relationship and saves it.
Imports ConstitData = Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.RELibB

<System.CLSCompliant(False)> Partial Public Class frm_Tribute

    ''' <summary>
    ''' Owning plugin; supplies the session context, localizer, code tables, user preferences and
    ''' exception handling for every step on this form.
    ''' </summary>
    Dim Plugin As Plugin
    ''' <summary>
    ''' Online tribute data shown and edited by the form. Its IDs, type, description and
    ''' acknowledgee flags are overwritten in place, so whoever holds the same object sees the
    ''' result.
    ''' </summary>
    Friend Tribute As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation.TributeInformation
    ''' <summary>
    ''' ID of the record tribute to preselect in the combo. AddUserTributeToCombo may overwrite it
    ''' with the best match it finds.
    ''' </summary>
    Friend TributeId As Int32
    ''' <summary>
    ''' Honor/memorial record being matched. The form closes it down when the record is replaced and
    ''' when the form closes.
    ''' </summary>
    Dim m_oRecord As ConstitData.CRecord
    ''' <summary>
    ''' Relationship picked or created for the acknowledgee by ResolveAcknowledgeeRelationship. It
    ''' is closed down when the form closes.
    ''' </summary>
    Dim m_oRelation As ConstitData.CIndividual2
    ''' <summary>
    ''' Formats addresses for the acknowledgee block and the linked-acknowledgee box.
    ''' </summary>
    Dim m_oConstituentHelper As ConstituentHelper

    ''' <summary>
    ''' The plugin is required: every later step reads services from it, so a null plugin is
    ''' rejected here.
    ''' </summary>
    Public Sub New(ByVal plugin As Plugin)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

        If plugin Is Nothing Then Throw New ArgumentNullException("plugin")
        Me.Plugin = plugin
        ' The helper is built from the same plugin so address formatting follows its settings.
        m_oConstituentHelper = New ConstituentHelper(plugin)

        ' Localizes the designer captions. The Load handler later sets lblHonMem to a fixed
        ' caption.
        Me.lblHonMem.Text = Me.Plugin.StringLocalizer.BBString(Me.lblHonMem.Text)
        Me.LabelWarning.Text = Me.Plugin.StringLocalizer.BBString(Me.LabelWarning.Text)

    End Sub

    ''' <summary>
    ''' Constituent ID of the relationship linked as acknowledgee; zero means none is known yet.
    ''' </summary>
    Private _AckRelationshipID As Int32
    Public Property AckRelationshipID() As Int32
        Get
            Return Me._AckRelationshipID
        End Get
        Set(ByVal value As Int32)
            Me._AckRelationshipID = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the controls from Tribute, loads the record and its tributes, then settles the
    ''' acknowledgee display. The tribute combo must be filled after the record is loaded.
    ''' </summary>
    Private Sub frm_Tribute_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Wait cursor while the record loads; the lookup paths reset it to the default before
        ' showing their own windows.
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Me.txtHonMem.Text = Tribute.Name
        Me.txtType.Text = Tribute.TributeType
        Me.txtMessage.Text = Tribute.Description

        Me.lblHonMem.Text = "Honor/Memorial:"
        Me.AxSuperEdit70Ex1.Locked = True
        Try
            ' The user's preferred text back color is stored as an OLE color number. It is set
            ' directly on the edit control and converted for the combo box; any failure leaves the
            ' default colors.
            Dim lTextBackColor As Int32 = CInt(Me.Plugin.CommonCode.Users_GetUserPref(EUSERFields.EUSER_BackColor))
            Me.AxSuperEdit70Ex1.TextBoxObject.BackColor = lTextBackColor
            Me.cboTribute.BackColor = System.Drawing.ColorTranslator.FromOle(lTextBackColor)

        Catch ex As Exception

        End Try

        'Get D/O
        LoadHonorMemorial(Tribute.TributeRecordID)

        'Tributes, if any exist
        LoadTributeInformation() 'got to be loaded after LoadHonorMemorial()

        ' Setting the checkbox raises CheckedChanged, which enables or disables txtAckn and
        ' rebuilds its text; it is set false first so a missing acknowledgee leaves it unchecked.
        Me.cbSelfAck.Checked = False
        If (Tribute.Acknowledgee IsNot Nothing) Then
            Me.cbSelfAck.Checked = Tribute.Acknowledgee.SelfAcknowledge
        End If
        ' Shows the online acknowledgee details. LoadLinkedAckInfo below replaces this text when a
        ' linked relationship is found.
        Me.txtAckn.Text = BuildAcknowledgeeBlock()

        ' If tribute acknowledgment information is then populate the fields
        Dim lAckRelationshipID As Int32 = Me.AckRelationshipID
        ' With no relationship ID set by the caller, it is looked up through the acknowledgee
        ' already saved on the record's tribute.
        If lAckRelationshipID = 0 Then
            lAckRelationshipID = RelationshipIDFromAckID()
        End If

        Me.LoadLinkedAckInfo(lAckRelationshipID)

        'buttons
        EnableButtons()
        ' Once a record is loaded, the tribute type comes from its tributes and can't be edited;
        ' without a record it stays editable.
        Me.txtType.ReadOnly = Me.m_oRecord IsNot Nothing

    End Sub

    ''' <summary>
    ''' Closes any previously loaded record, then loads the given ID in the plugin session. IDs of
    ''' zero or less load nothing. If Init or Load throws, the half-loaded record is closed and
    ''' m_oRecord becomes Nothing, which the rest of the form treats as no record.
    ''' </summary>
    Friend Sub LoadHonorMemorial(ByVal recordID As Int32)
        If Me.m_oRecord IsNot Nothing Then LateBoundCloseDown(Me.m_oRecord)
        If recordID > 0 Then
            Me.m_oRecord = New ConstitData.CRecord
            Try
                Me.m_oRecord.Init(Me.Plugin.SessionContext)
                Me.m_oRecord.Load(recordID)
            Catch ex As Exception
                Me.m_oRecord.CloseDown()
                Me.m_oRecord = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the multi-line acknowledgee text: full name, formatted address, then phone and email
    ''' only when they aren't blank. Without an acknowledgee it returns a fixed notice instead.
    ''' </summary>
    Private Function BuildAcknowledgeeBlock() As String
        If Me.Tribute.Acknowledgee IsNot Nothing Then
            Dim sb As System.Text.StringBuilder = New Text.StringBuilder()
            With Me.Tribute.Acknowledgee
                sb.AppendLine(.FullName)
                sb.AppendLine(m_oConstituentHelper.FormattedAddress(.Address))
                If Not String.IsNullOrWhiteSpace(.Phone) Then sb.AppendLine(.Phone)
                If Not String.IsNullOrWhiteSpace(.EmailAddress) Then sb.AppendLine(.EmailAddress)
            End With
            Return sb.ToString()
        Else
            Return "No acknowledgee specified."
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the combo from the loaded record's tributes and sets the lookup control's mode.
    ''' With a record, the secondary button opens that record; without one, only the lookup is
    ''' offered and the text is cleared.
    ''' </summary>
    Private Sub LoadTributeInformation()
        Me.cboTribute.Items.Clear()
        If Me.m_oRecord IsNot Nothing Then
            ' Shows the record's full name in the lookup control and turns on the secondary
            ' button, which OpenHonorMemorial_ButtonClick uses to tell open from lookup.
            With Me.AxSuperEdit70Ex1
                .style = Eltelix.PIA.RE7.LO_SCWrap.BitmapStyles.kStyleCodeTableListOnLook
                .styleSecondary = Eltelix.PIA.RE7.LO_SCWrap.BitmapStyles.kStyleOperatorList
                .TextBoxObject.Text = Me.m_oRecord.Fields(ERECORDSFields.eRecordsFullName)
                .ShowSecondaryButton = True
            End With

            With Me.cboTribute
                ' The combo shows TributeItem.TributeMessage and uses TributeItem.TributeID as its
                ' value.
                .DisplayMember = "TributeMessage"
                .ValueMember = "TributeID"
                ' Left at 0 when nothing matches TributeId, so the first item is selected: the
                ' online tribute item when AddUserTributeToCombo added it, as it goes in first.
                Dim selectedIndex As Int32
                With .Items
                    .Clear()
                    ' Must run before the loop. It may reset TributeId to the best matching record
                    ' tribute, and it adds the online tribute as the first item when nothing
                    ' matches.
                    Me.AddUserTributeToCombo(Me.m_oRecord.Tributes)
                    For Each oTribute As Eltelix.PIA.RE7.ConstitData.CTribute In Me.m_oRecord.Tributes
                        ' Only record tributes with a nonzero data form ID are listed.
                        If Val(oTribute.Fields(ConstitData.ETributeFields.eTributeDataFormID)) <> 0 Then
                            Dim ti As TributeItem = New TributeItem(oTribute)
                            .Add(ti)
                            ' Val turns the field to a number for comparison. A blank or
                            ' non-numeric field gives 0.
                            If Me.TributeId = Val(oTribute.Fields(ConstitData.ETributeFields.eTributeID)) Then
                                selectedIndex = .IndexOf(ti)
                            End If
                        End If
                    Next
                End With
                ' Selecting an item enables OK through EnableButtons, which callers run after this
                ' method.
                If .Items.Count > 0 Then .SelectedIndex = selectedIndex
            End With
        Else
            ' No record: the control offers only the lookup, so any button click searches for a
            ' record.
            With Me.AxSuperEdit70Ex1
                .style = Eltelix.PIA.RE7.LO_SCWrap.BitmapStyles.kStyleOperatorList
                .ShowSecondaryButton = False
                .TextBoxObject.Text = ""
            End With
        End If
    End Sub

    ''' <summary>
    ''' Loosest match: the record tribute's type equals txtType, ignoring case and surrounding
    ''' spaces.
    ''' </summary>
    Private Function IsTributeMatch(ByVal o As Eltelix.PIA.RE7.ConstitData.CTribute) As Boolean
        Return (o IsNot Nothing) AndAlso EqualsIgnoreCase(StringValue(o.Fields(Eltelix.PIA.RE7.ConstitData.ETributeFields.eTributeDataFormDesc)).Trim, Me.txtType.Text.Trim)
    End Function

    ''' <summary>
    ''' Strictest match: both the message and the type equal the form's fields, ignoring case and
    ''' surrounding spaces.
    ''' </summary>
    Private Function IsTributeMatchDesc(ByVal o As Eltelix.PIA.RE7.ConstitData.CTribute) As Boolean
        Return (o IsNot Nothing) AndAlso _
              EqualsIgnoreCase(StringValue(o.Fields(Eltelix.PIA.RE7.ConstitData.ETributeFields.eTributeMessage)).Trim, Me.txtMessage.Text.Trim) AndAlso _
              EqualsIgnoreCase(StringValue(o.Fields(Eltelix.PIA.RE7.ConstitData.ETributeFields.eTributeDataFormDesc)).Trim, Me.txtType.Text.Trim)
    End Function

    ''' <summary>
    ''' Middle match: the record tribute has an empty message and its type equals txtType.
    ''' </summary>
    Private Function IsTributeMatchBlankDesc(ByVal o As Eltelix.PIA.RE7.ConstitData.CTribute) As Boolean
        Return (o IsNot Nothing) AndAlso _
              EqualsIgnoreCase(StringValue(o.Fields(Eltelix.PIA.RE7.ConstitData.ETributeFields.eTributeMessage)).Trim, "") AndAlso _
              EqualsIgnoreCase(StringValue(o.Fields(Eltelix.PIA.RE7.ConstitData.ETributeFields.eTributeDataFormDesc)).Trim, Me.txtType.Text.Trim)
    End Function


    ''' <summary>
    ''' Turns a null field value into an empty string so callers can Trim it without a null check.
    ''' </summary>
    Private Function StringValue(ByVal s As Object) As String
        If s IsNot Nothing Then
            Return CType(s, String)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Tries three passes from strictest to loosest: message and type, then blank message and type,
    ''' then type alone. The first hit sets TributeId. For example, with type "Honor" and message
    ''' "For my coach", a tribute (Honor, "For my coach") wins over an earlier (Honor, "").
    ''' </summary>
    Private Sub AddUserTributeToCombo(ByVal tributes As Eltelix.PIA.RE7.ConstitData.CTributes)
        ' Try to find an exact match
        Dim foundTribute As Boolean = False

        ' Pass 1: message and type both match.
        For Each oTribute As Eltelix.PIA.RE7.ConstitData.CTribute In tributes
            If IsTributeMatchDesc(oTribute) Then
                foundTribute = True
                Me.TributeId = CInt(Val(oTribute.Fields(Eltelix.PIA.RE7.ConstitData.ETributeFields.eTributeID)))
                Exit For
            End If
        Next

        ' Pass 2 runs only if pass 1 found nothing.
        If Not foundTribute Then
            For Each oTribute As Eltelix.PIA.RE7.ConstitData.CTribute In tributes
                If IsTributeMatchBlankDesc(oTribute) Then
                    foundTribute = True
                    Me.TributeId = CInt(Val(oTribute.Fields(Eltelix.PIA.RE7.ConstitData.ETributeFields.eTributeID)))
                    Exit For
                End If
            Next
        End If

        ' Pass 3 runs only if both earlier passes found nothing.
        If Not foundTribute Then
            For Each oTribute As Eltelix.PIA.RE7.ConstitData.CTribute In tributes
                If IsTributeMatch(oTribute) Then
                    foundTribute = True
                    Me.TributeId = CInt(Val(oTribute.Fields(Eltelix.PIA.RE7.ConstitData.ETributeFields.eTributeID)))
                    Exit For
                End If
            Next
        End If

        ' When nothing matched and the online tribute has a type, the online tribute is listed
        ' with the current txtType and preselected. Its ID is Tribute.TributeID, so btn_Ok_Click
        ' can tell it isn't one of the record's tributes.
        If (Not foundTribute AndAlso Len(Me.Tribute.TributeType) > 0) Then
            Me.Tribute.TributeType = Me.txtType.Text
            Dim onlineTributeItem As TributeItem = New TributeItem(Me.Tribute)
            Me.cboTribute.Items.Add(onlineTributeItem)
            Me.cboTribute.SelectedItem = onlineTributeItem
        End If
    End Sub

    ''' <summary>
    ''' Picks lookup or open from the control state. By operator precedence the test is (secondary
    ''' shown AndAlso button 2) OrElse secondary hidden, so without a record any click looks up.
    ''' With a record, button 2 looks up and the other button opens the loaded record.
    ''' </summary>
    Private Sub OpenHonorMemorial_ButtonClick(ByVal sender As Object, ByVal e As AxEltelix.PIA.RE7.LO_SCWrap.__SEditWrapper_ButtonClickEvent) Handles AxSuperEdit70Ex1.ButtonClick
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        ' Example: with a record loaded and button 2 pressed, the first clause is true and a new
        ' search runs. With the other button, the record window opens.
        If Me.AxSuperEdit70Ex1.ShowSecondaryButton AndAlso e.lbutton = 2 OrElse _
           Not Me.AxSuperEdit70Ex1.ShowSecondaryButton Then
            Me.LookupExistingHonorMemorial()
        Else
            Me.OpenExistingHonorMemorial()
        End If

        'tributes
        Me.LoadTributeInformation()

        EnableButtons()
        Me.txtType.ReadOnly = Me.m_oRecord IsNot Nothing

    End Sub

    ''' <summary>
    ''' Opens the constituent search screen prefilled from the online tribute name. On a selection
    ''' it replaces m_oRecord with a tribute record built by GiftAndRegInformationHelper. On cancel,
    ''' m_oRecord is left as it was.
    ''' </summary>
    Private Sub LookupExistingHonorMemorial()
        Dim giveName As String = Nothing
        Dim keyName As String = Nothing

        ' Splits the tribute name into first and key name, which become the search defaults.
        Me.Plugin.CommonCode.ParseName(Tribute.Name, , giveName, , keyName)
        Dim ps As New Eltelix.PIA.RE7.RELibA.CPathsClass()
        ps.RegRoot = Me.Plugin.SessionContext.RegRoot

        Dim rf As IBBSearchScreen
        ' The search screen is created late-bound, through the ProgID the paths object resolves
        ' for the record finder library.
        rf = CreateObject(ps.GetProgIDForDLL(Eltelix.PIA.RE7.RELibA.bbOLEDlls.bboRecFinder, "CSearchScreen"), "")

        With rf
            .Init(Me.Plugin.SessionContext)
            .AllowAddNew(bbSearchTypes.bbSTconstituent) = True
            .ClearSearchTypes()
            .AddSearchType(bbSearchTypes.bbSTindividual)
            .DefaultSearchType = bbSearchTypes.bbSTindividual
            .LimitFlags = RecordFinderLimits.bbRFLimitConstituent
            .CustomProperty("KEY_NAME") = keyName
            .CustomProperty("FIRST_NAME") = giveName
            ' Runs the search at once only when a key name was parsed; otherwise the screen opens
            ' empty.
            .SearchOnLoad = Len(keyName) > 0

            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            'call ShowSearchForm as a function so that the cancel button can be detected
            If .ShowSearchForm Then
                Dim helper As GiftAndRegInformationHelper = New GiftAndRegInformationHelper(Me.Plugin)
                Dim oPrevRecord As ConstitData.CRecord = Me.m_oRecord
                Select Case .SelectedOption
                    ' Adding new or choosing outside the user's own query builds the tribute
                    ' record from the online tribute data alone.
                    Case bbSearchScreenOption.bbSearchScreenOptionAddNew, bbSearchScreenOption.bbSearchScreenOptionSearchSelectOutsideOwnQuery
                        Me.m_oRecord = helper.CreateTributeRecord(Me.Tribute, Nothing)

                    Case bbSearchScreenOption.bbSearchScreenOptionSearchSelect
                        'create a tribute record and populate it with data from tribute
                        'to avoid changing separate tribute information with modifications
                        Me.m_oRecord = CType(.SelectedDataObject, ConstitData.CRecord)
                        Me.m_oRecord = helper.CreateTributeRecord(Me.Tribute, Me.m_oRecord)

                End Select
                ' The old record is closed only when it was actually replaced, so a helper that
                ' returns the same object doesn't close the record now in use.
                If oPrevRecord IsNot Nothing AndAlso oPrevRecord IsNot Me.m_oRecord Then LateBoundCloseDown(oPrevRecord)
            End If

            ' The search screen is closed down whether or not the user selected anything.
            LateBoundCloseDown(rf, "Eltelix.PIA.RE7.BBInterfaces.IBBSearchScreen", "Eltelix.PIA.RE7.BBInterfaces")
        End With
    End Sub

    ''' <summary>
    ''' Reached only when the secondary button shows, which LoadTributeInformation sets only with a
    ''' record loaded, so m_oRecord isn't Nothing here.
    ''' </summary>
    Private Sub OpenExistingHonorMemorial()
        ' The ID is read before the record window opens so the record can be reloaded from it
        ' afterwards.
        Dim loadedRecordId As Int32 = CInt(Me.m_oRecord.Fields(ERECORDSFields.eRecordsRecordID))

        Dim miscui As IBBMiscUI = CType(New Eltelix.PIA.RE7.RELibUI.CMiscUIClass, IBBMiscUI)
        miscui.Init(Plugin.SessionContext)
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        ' Opens the loaded record in the standard record window.
        miscui.ShowUIForDataObjectO(bbDataObjConstants.eRecord, CType(Me.m_oRecord, IBBDataObject), True, 0, Nothing, Nothing)
        miscui.CloseDown()

        'load tribute information in case the user opt to create new tribute for honor memorial
        Me.LoadHonorMemorial(loadedRecordId)
    End Sub

    Private Sub EnableButtons()
        ' OK needs a tribute selected in the combo.
        Me.btn_Ok.Enabled = (Me.cboTribute.SelectedIndex >= 0)
    End Sub

    ''' <summary>
    ''' Finds the record tribute matching the form, or adds one, and stores its ID in
    ''' Tribute.TributeID. If nothing is found and the type is blank, or the user declines adding
    ''' the type, the ID stays as it was.
    ''' </summary>
    Private Sub SetTributeInformation()
        'assumes record does not have matching Tribute which has already been check by the caller
        Dim matchedTribute As ConstitData.CTribute = Nothing
        Dim existsMatchWithDescription As Boolean = False

        With Me.m_oRecord
            ' A known tribute ID is looked up directly by its string key in the record's Tributes
            ' collection.
            If Me.Tribute.TributeID > 0 Then
                matchedTribute = Me.m_oRecord.Tributes(CStr(Me.Tribute.TributeID))
            Else

                ' Without an ID, the same three matching passes as AddUserTributeToCombo are used.
                For Each o As Eltelix.PIA.RE7.ConstitData.CTribute In .Tributes
                    If IsTributeMatchDesc(o) Then
                        matchedTribute = o
                        existsMatchWithDescription = True
                        Exit For
                    End If
                Next

                If Not existsMatchWithDescription Then
                    For Each o As Eltelix.PIA.RE7.ConstitData.CTribute In .Tributes
                        If IsTributeMatchBlankDesc(o) Then
                            matchedTribute = o
                            Exit For
                        End If
                    Next
                End If

                If Not existsMatchWithDescription Then
                    For Each o As Eltelix.PIA.RE7.ConstitData.CTribute In .Tributes
                        If IsTributeMatch(o) Then
                            matchedTribute = o
                            Exit For
                        End If
                    Next
                End If
            End If

            ' A new tribute is added only when nothing matched and a type was entered.
            If matchedTribute Is Nothing AndAlso (Len(txtType.Text.Trim) > 0) Then
                'did not find a match so add the tribute, even though appears to be dup
                'use the txtType as the tribute type
                'when user saves the record the user can always delete the tribute
                If Me.Plugin.CodeTableServer.GetTableEntryID(txtType.Text, ECodeTableNumbers.eTributeForm) = 0 Then
                    ' The type must exist in the tribute form code table. If the user doesn't
                    ' answer OK, the method returns without adding a tribute.
                    If MsgBox("Add " & txtType.Text & " to Tribute Types?", MsgBoxStyle.OkCancel, Me.Plugin.SessionContext.MsgBoxCaption) <> MsgBoxResult.Ok Then Exit Sub
                    'add the code table entry and update the text box with the type exactly as it exists in code tables
                    CodeTable.EnsureTableEntry(Me.Plugin, ECodeTableNumbers.eTributeForm, txtType.Text, False, True)
                End If

                ' The new tribute's ID is read right away. btn_Ok_Click treats a negative ID as a
                ' tribute that isn't saved yet.
                With .Tributes.Add
                    .Fields(ConstitData.ETributeFields.eTributeDataFormDesc) = Me.txtType.Text.Trim
                    Me.Tribute.TributeID = CInt(.Fields(ConstitData.ETributeFields.eTributeID))
                End With
            ElseIf Not matchedTribute Is Nothing Then
                Me.Tribute.TributeID = CInt(matchedTribute.Fields(ConstitData.ETributeFields.eTributeID))
            End If

        End With

    End Sub

    ''' <summary>
    ''' Sets m_oRelation for a non-self acknowledgee: it reuses a matching individual relationship
    ''' of the record or creates one, in a bypass session. Self-acknowledge clears it.
    ''' </summary>
    Private Sub ResolveAcknowledgeeRelationship()
        If Me.Tribute.Acknowledgee IsNot Nothing Then
            'need ByPass session to update records
            Dim bypssSession As IBBSessionContext = Plugin.CommonCode.GetBypassContext( _
               BYPASS_FLAG.bbBypassELS, _
               Me.Plugin.SDLK1)

            If Me.Tribute.Acknowledgee.SelfAcknowledge Then
                'Self-acknowledge
                Me.m_oRelation = Nothing
                'nothing to do
            Else
                ' A relationship already chosen is kept; otherwise the record's individual
                ' relationships are searched.
                If Me.m_oRelation Is Nothing Then

                    Dim spouseCheck As New ConstitData.CIndividuals2Class
                    spouseCheck.Init(bypssSession, CInt(Me.m_oRecord.Fields(ERECORDSFields.eRecordsRecordID)), ConstitData.TopViewFilter_Individual2.bbTVFilteredView, Nothing, False)

                    'match check on required fields
                    For Each rel As ConstitData.CIndividual2 In spouseCheck
                        ' The first relationship that IndividualsMatch accepts is kept. Each one
                        ' rejected is closed down at once.
                        If IndividualsMatch(Me.Tribute.Acknowledgee, rel) Then
                            Me.m_oRelation = rel
                            Exit For
                        Else
                            rel.CloseDown()
                            rel = Nothing
                        End If
                    Next
                    If spouseCheck IsNot Nothing Then spouseCheck.CloseDown()
                End If


                ' No match: a new relationship is built from the acknowledgee data. It can still
                ' be Nothing when the name has no last name.
                If Me.m_oRelation Is Nothing Then
                    Me.m_oRelation = CreateAckRelationship(Me.Tribute.Acknowledgee, CInt(Me.m_oRecord.Fields(ERECORDSFields.eRecordsRecordID)), bypssSession)
                Else
                    ' For a matched relationship, the online phone and email are added to its
                    ' address.
                    PopulatePhones(Me.Tribute.Acknowledgee, Me.m_oRelation.Address.Phones, Me.Plugin)
                End If
            End If
            'want RE to be post primary always
            If Me.m_oRelation IsNot Nothing Then Me.m_oRelation.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2PostPrimary) = bbTF.bbTrue

        End If
    End Sub

    ''' <summary>
    ''' Returns the constituent ID linked to the online acknowledgee on the record's tribute, or 0.
    ''' It needs an acknowledgee with a positive ID, a loaded record and a positive tribute ID. A
    ''' tribute ID not in the collection depends on that collection's keyed lookup.
    ''' </summary>
    Private Function RelationshipIDFromAckID() As Int32
        If Me.Tribute.Acknowledgee IsNot Nothing AndAlso Me.Tribute.Acknowledgee.AcknowledgeeID > 0 AndAlso Me.m_oRecord IsNot Nothing AndAlso Me.Tribute.TributeID > 0 Then

            Dim oTrbAck As ConstitData.CTributeAcknowledgee
            Dim acknRelID As Int32

            For Each oTrbAck In Me.m_oRecord.Tributes(CStr(Me.Tribute.TributeID)).Acknowledgees
                If oTrbAck.Fields(ConstitData.ETributeAcknowledgeeFields.eTributeAcknowledgeeID) = Me.Tribute.Acknowledgee.AcknowledgeeID Then
                    acknRelID = CInt(oTrbAck.Fields(ConstitData.ETributeAcknowledgeeFields.eTributeAcknowledgeeConstitID))
                    Return acknRelID
                End If
            Next
            ' Reached when no acknowledgee on the tribute has the online acknowledgee ID;
            ' acknRelID is still 0.
            Return acknRelID
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Decides whether an existing relationship is the online acknowledgee. A known relationship ID
    ''' that equals the individual's constituent ID matches at once. Otherwise the last name must
    ''' match, and first and middle names are compared only when the parsed name has them. Street
    ''' and city must match, then county for UK installations or state elsewhere; all comparisons
    ''' ignore case.
    ''' </summary>
    Private Function IndividualsMatch(ByVal tribAckn As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation.TributeInformation.AcknowledgeeInformation, _
                                      ByVal ind As ConstitData.CIndividual2) As Boolean
        Dim firstName As String = Nothing
        Dim middleName As String = Nothing
        Dim lastName As String = Nothing
        Dim acknRelID As Int32

        acknRelID = Me.AckRelationshipID
        If acknRelID = 0 Then
            acknRelID = Me.RelationshipIDFromAckID()
        End If

        ' Example: with AckRelationshipID 0 and the saved acknowledgee linking constituent 57, an
        ' individual with constituent ID 57 matches whatever its name or address.
        If acknRelID > 0 AndAlso acknRelID = ind.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2ConstitID) Then
            Return True
        End If

        Me.Plugin.CommonCode.ParseName(tribAckn.FullName, , firstName, middleName, lastName)

        If Not EqualsIgnoreCase(lastName, CStr(ind.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2LastKeyname))) Then
            ' Example: a parsed name with no middle name skips the middle-name test, so that
            ' relationship can still match on first and last name.
            Return False
        ElseIf Len(firstName) > 0 AndAlso Not EqualsIgnoreCase(firstName, CStr(ind.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2FirstName))) Then
            Return False
        ElseIf Len(middleName) > 0 AndAlso Not EqualsIgnoreCase(middleName, CStr(ind.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2MiddleName))) Then
            Return False
        Else
            'check on address block
            If Not EqualsIgnoreCase(tribAckn.Address.StreetAddress, CStr(ind.Address.Fields(ECONSTIT_ADDRESSFields.eConstAddrAddressBlock))) Then
                Return False
            ElseIf Not EqualsIgnoreCase(tribAckn.Address.City, CStr(ind.Address.Fields(ECONSTIT_ADDRESSFields.eConstAddrCity))) Then
                Return False
            ElseIf Me.Plugin.SessionContext.InstalledCountry = bbInstalledCountries.bbICUK AndAlso _
                 Not EqualsIgnoreCase(tribAckn.Address.County, CStr(ind.Address.Fields(ECONSTIT_ADDRESSFields.eConstAddrCounty))) Then
                Return False
            ElseIf Me.Plugin.SessionContext.InstalledCountry <> bbInstalledCountries.bbICUK AndAlso _
                Not EqualsIgnoreCase(tribAckn.Address.State, CStr(ind.Address.Fields(ECONSTIT_ADDRESSFields.eConstAddrState))) Then
                Return False
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Builds an unsaved individual relationship for the record from the online acknowledgee: name
    ''' parts, address, phone and email. It returns Nothing when the parsed name has no last name,
    ''' since that field is required here.
    ''' </summary>
    Private Function CreateAckRelationship(ByVal acknInfo As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation.TributeInformation.AcknowledgeeInformation, _
                                          ByVal recordID As Int32, _
                                          ByVal byPassSession As IBBSessionContext) As ConstitData.CIndividual2
        Dim ackRelationship As ConstitData.CIndividual2 = New ConstitData.CIndividual2()
        Dim lastname As String = Nothing
        Dim firstName As String = Nothing
        Dim middleName As String = Nothing
        Dim title As String = Nothing
        Dim suffix As String = Nothing

        ackRelationship.Init(byPassSession)
        ' Links the new relationship to the honor/memorial record.
        ackRelationship.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2RelatedrecordID) = recordID

        Me.Plugin.CommonCode.ParseName(acknInfo.FullName, title, firstName, middleName, lastname, suffix)
        With ackRelationship
            'adds lastkey name
            If lastname IsNot Nothing AndAlso Len(lastname) > 0 Then
                .Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2LastKeyname) = lastname
            Else
                ackRelationship = Nothing
                CreateAckRelationship = Nothing
                Exit Function
            End If

            'add first name
            .Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2FirstName) = firstName

            .Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2MiddleName) = middleName

            .Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2Title1) = title
            .Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2Suffix1) = suffix

            ' Finds the user code table behind the preferred address city field and adds the
            ' acknowledgee's city to it if missing, so the address update below can store it.
            Dim tableNumber As Int32 = CType(.Address, IBBDataObject).MetaField.UserTableNumber(ConstituentDataProvider.GetRERecordIDFromDorrivoID(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressCity, False))

            If tableNumber > 0 AndAlso Not CodeTable.IsTableEntry(Me.Plugin, tableNumber, acknInfo.Address.City, 0) Then
                CodeTable.EnsureTableEntry(Me.Plugin, tableNumber, acknInfo.Address.City, False, True)
            End If

            'add address.
            UpdateAddress(Me.Plugin.CommonCode, Me.Plugin.CodeTableServer, acknInfo.Address, .Address, Me.Plugin.Options.AddressCodeTableEntryID, Me.Plugin)

            With .Address
                PopulatePhones(acknInfo, .Phones, Me.Plugin)
            End With

        End With

        Return ackRelationship

    End Function

    ''' <summary>
    ''' Adds the acknowledgee's phone and email to the given phone collection. Each type comes from
    ''' the online PhoneTypes and falls back to the plugin's default type; a value is skipped if no
    ''' type is found. An empty phone or email adds nothing.
    ''' </summary>
    Private Overloads Shared Sub PopulatePhones(ByVal acknInfo As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation.TributeInformation.AcknowledgeeInformation, _
                                                     ByVal phones As ConstitData.CConstitAddressPhones, _
                                                     ByVal plugin As Plugin)

        If Len(acknInfo.Phone) > 0 Then
            Dim phoneTypeStr As String = Nothing
            If (acknInfo.PhoneTypes IsNot Nothing) Then phoneTypeStr = acknInfo.PhoneTypes.Personal
            If Len(phoneTypeStr) = 0 Then phoneTypeStr = plugin.GetPhoneType(EST_PhoneType.bbSTPhone)
            If Len(phoneTypeStr) > 0 Then GiftAndRegInformationHelper.PopulatePhoneRecord(acknInfo.Phone, phoneTypeStr, phones)
        End If

        If Len(acknInfo.EmailAddress) > 0 Then
            Dim emailTypeStr As String = Nothing
            If (acknInfo.PhoneTypes IsNot Nothing) Then emailTypeStr = acknInfo.PhoneTypes.Email
            If Len(emailTypeStr) = 0 Then emailTypeStr = plugin.GetPhoneType(EST_PhoneType.bbSTEMailAddress)
            If Len(emailTypeStr) > 0 Then GiftAndRegInformationHelper.PopulatePhoneRecord(acknInfo.EmailAddress, emailTypeStr, phones)
        End If

    End Sub

    ''' <summary>
    ''' Confirms with the user, with No as the default, then sets the chosen tribute on Tribute. A
    ''' tribute not on the record is added first, along with a save. On success, setting
    ''' DialogResult closes the dialog; any exception is shown through the plugin and the dialog
    ''' stays open.
    ''' </summary>
    Private Sub btn_Ok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Ok.Click
        Dim answer As MsgBoxResult = MsgBox("Tribute information submitted online will be overwritten with information of the existing acknowledgee record. This action cannot be reverted. Do you want to proceed?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, Me.Plugin.SessionContext.MsgBoxCaption)
        If answer = MsgBoxResult.No Then Exit Sub

        Try
            ' The selected item's ID is tested against the record. The online item carries the
            ' online ID, which normally isn't on the record, so it falls to the add-new branch.
            Dim currId As Int32 = CType(Me.cboTribute.SelectedItem, TributeItem).TributeID
            If Me.m_oRecord.Tributes.IsMember(currId) Then
                'existing tribute
                Me.Tribute.TributeID = currId
                Me.Tribute.TributeRecordID = CInt(Me.m_oRecord.Fields(ERECORDSFields.eRecordsRecordID))
            Else
                'add new tribute
                Me.Tribute.TributeID = 0
            End If

            If Me.Tribute.TributeID = 0 Then
                Me.SetTributeInformation()
                ' Nothing was matched or added, for example because the user declined the new
                ' tribute type. The dialog stays open.
                If Me.Tribute.TributeID = 0 Then Exit Sub
                ' A negative ID marks a tribute added by SetTributeInformation that isn't saved
                ' yet. The record is saved, and its real ID is read back through the object taken
                ' before the save.
                If Me.Tribute.TributeID <= 0 Then
                    Dim existingTribute As ConstitData.CTribute = Me.m_oRecord.Tributes(CStr(Me.Tribute.TributeID))

                    If CType(Me.m_oRecord, IBBDataObject).Dirty Then
                        Me.m_oRecord.ReadOnlyMode = False
                        Me.m_oRecord.Save()
                    End If

                    Me.Tribute.TributeID = CInt(existingTribute.Fields(ConstitData.ETributeFields.eTributeID))
                    Me.Tribute.TributeRecordID = CInt(Me.m_oRecord.Fields(ERECORDSFields.eRecordsRecordID))
                End If
            End If

            ' Self-acknowledge clears the acknowledgee and relationship IDs so
            ' AddTributeAcknowledgee links no separate relationship. Without an acknowledgee, one
            ' is created to carry the flag.
            If Me.cbSelfAck.Checked Then
                If Me.Tribute.Acknowledgee Is Nothing Then Me.Tribute.Acknowledgee = New Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation.TributeInformation.AcknowledgeeInformation()
                Me.Tribute.Acknowledgee.SelfAcknowledge = True
                Me.Tribute.Acknowledgee.AcknowledgeeID = 0
                Me.Tribute.Acknowledgee.LinkedRelationshipID = 0
            ElseIf (Me.Tribute.Acknowledgee IsNot Nothing) Then
                Me.Tribute.Acknowledgee.SelfAcknowledge = False
            End If
            ' The message box text is kept as the tribute description.
            Me.Tribute.Description = Me.txtMessage.Text

            Me.DialogResult = Windows.Forms.DialogResult.OK
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

        Catch ex As Exception
            Me.Plugin.HandleException(ex, Me.Plugin.SessionContext.MsgBoxCaption, False)
        End Try
    End Sub

    '
    'When user chooses OK
    'Add a tributeAcknowledgee to record, if there is code here to create one
    Friend Sub AddTributeAcknowledgee(ByVal tributeID As Int32)
        Dim acknRelationshipId As Int32
        Dim existing As ConstitData.CTribute
        Dim ackn As ConstitData.CTributeAcknowledgee

        ' Must come first so m_oRelation is set before the relationship ID is chosen.
        Me.ResolveAcknowledgeeRelationship()

        'Add the acknowledgee if they have something to add

        If tributeID > 0 Then
            existing = Me.m_oRecord.Tributes(CStr(tributeID))

            'Get relationship id value (if we need one):
            If acknRelationshipId = 0 Then
                If Me.Tribute.Acknowledgee IsNot Nothing AndAlso Me.Tribute.Acknowledgee.LinkedRelationshipID <> 0 Then
                    'an id is provided by the website, use that
                    acknRelationshipId = Me.Tribute.Acknowledgee.LinkedRelationshipID
                ElseIf Me.m_oRelation IsNot Nothing Then
                    'nope, so resolve it

                    'save relationship id
                    Try
                        ' The relationship is saved first so that it has a constituent ID to link.
                        ' A save error is passed on to the caller and nothing is linked.
                        If CType(Me.m_oRelation, IBBDataObject).Dirty Then
                            Me.m_oRelation.Save()
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                    acknRelationshipId = Me.m_oRelation.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2ConstitID)

                Else
                    acknRelationshipId = 0
                End If
            End If

            ackn = Nothing
            If Me.Tribute.Acknowledgee IsNot Nothing Then
                Me.Tribute.Acknowledgee.LinkedRelationshipID = acknRelationshipId

                ' Example: for self-acknowledge the ID is 0, so an acknowledgee already stored
                ' with constituent ID 0 is reused rather than duplicated.
                For Each oTributeAcknowledgee As ConstitData.CTributeAcknowledgee In existing.Acknowledgees
                    If oTributeAcknowledgee.Fields(ConstitData.ETributeAcknowledgeeFields.eTributeAcknowledgeeConstitID) = acknRelationshipId Then
                        ackn = oTributeAcknowledgee
                        Exit For
                    End If
                Next
                If ackn Is Nothing Then
                    If Me.Tribute.Acknowledgee.SelfAcknowledge OrElse acknRelationshipId > 0 Then
                        'self acknowledge or relationship resolved
                        ackn = existing.Acknowledgees.Add()
                        ackn.Fields(ConstitData.ETributeAcknowledgeeFields.eTributeAcknowledgeeConstitID) = acknRelationshipId
                        ' An acknowledgee added without a relationship is flagged as
                        ' self-acknowledge on the online data.
                        If acknRelationshipId <= 0 Then Me.Tribute.Acknowledgee.SelfAcknowledge = True
                    End If
                End If
            End If
            ' The record is saved when the tribute is still unsaved or an acknowledgee was found
            ' or added, and only if something changed.
            If Val(existing.Fields(ConstitData.ETributeFields.eTributeID)) <= 0 OrElse ackn IsNot Nothing Then
                If CType(Me.m_oRecord, IBBDataObject).Dirty Then
                    'Save record
                    Me.m_oRecord.ReadOnlyMode = False
                    Me.m_oRecord.Save()
                End If
            End If

            'stuff this into the string copy of the returned data
            Me.Tribute.TributeID = CInt(existing.Fields(ConstitData.ETributeFields.eTributeID))
            Me.Tribute.TributeRecordID = CInt(Me.m_oRecord.Fields(ERECORDSFields.eRecordsRecordID))
            If ackn IsNot Nothing Then Me.Tribute.Acknowledgee.AcknowledgeeID = CInt(ackn.Fields(ConstitData.ETributeAcknowledgeeFields.eTributeAcknowledgeeID))
        End If
    End Sub

    '
    'Check to see if the form is being manipulated
    '
    Private Sub frm_Tribute_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closes the record and relationship on every close, whether OK or cancel, so nothing
        ' outlives the form.
        If Me.m_oRecord IsNot Nothing Then
            Me.m_oRecord.CloseDown()
            Me.m_oRecord = Nothing
        End If

        If Me.m_oRelation IsNot Nothing Then
            Me.m_oRelation.CloseDown()
            Me.m_oRelation = Nothing
        End If

        'we are going to close - set the name of the honor/memorial again. 
        'Of course, if cancelled, this will be ignored by the consumer
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Me.Tribute.TributeType = Me.txtType.Text
            Me.Tribute.Description = Me.txtMessage.Text
        End If
        Dim supered As AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper
        ' The lookup control is removed from the form and disposed explicitly. The field is
        ' cleared first so nothing reaches the control afterwards.
        supered = Me.AxSuperEdit70Ex1
        Me.AxSuperEdit70Ex1 = Nothing
        Me.Controls.Remove(supered)
        supered.Dispose()
    End Sub

    Private Sub AxSuperEdit70Ex1_KeyDownEvent(ByVal sender As Object, ByVal e As AxEltelix.PIA.RE7.LO_SCWrap.__SEditWrapper_KeyDownEvent) Handles AxSuperEdit70Ex1.KeyDownEvent
        ' F6 and F7 pass button value 2. That takes the lookup path whether or not the secondary
        ' button shows, so the keys always start a new search.
        If e.keyCode = System.Windows.Forms.Keys.F7 OrElse e.keyCode = System.Windows.Forms.Keys.F6 Then
            'simulate the secondary button behavior
            Me.OpenHonorMemorial_ButtonClick(sender, New AxEltelix.PIA.RE7.LO_SCWrap.__SEditWrapper_ButtonClickEvent(2))
        End If
    End Sub

    Private Sub txtAckn_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAckn.KeyDown
        ' F7 in the acknowledgee box opens the relationship picker; the status bar hint is set on
        ' focus.
        If e.KeyCode = Keys.F7 Then
            SearchForAckRelation()
        End If
    End Sub

    ''' <summary>
    ''' A positive ID becomes AckRelationshipID. That relationship's name and formatted address then
    ''' fill both the linked box and the acknowledgee box. Zero or less only re-checks
    ''' self-acknowledge when the online data asks for it.
    ''' </summary>
    Private Sub LoadLinkedAckInfo(ByVal relationshipID As Int32)
        If Not relationshipID <= 0 Then
            Me.AckRelationshipID = relationshipID

            Dim relationship As New ConstitData.CIndividual2Class()
            relationship.Init(Me.Plugin.SessionContext)
            relationship.Load(Me.AckRelationshipID)
            If relationship IsNot Nothing Then
                Dim nameBlock As Text.StringBuilder = New Text.StringBuilder()
                With relationship
                    nameBlock.AppendLine(CStr(.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2FullName)))
                    nameBlock.AppendLine(m_oConstituentHelper.FormattedAddress(.Address))
                End With

                Me.TextBoxLinkedAck.Text = nameBlock.ToString()
                Me.txtAckn.Text = nameBlock.ToString()
            Else
                Me.TextBoxLinkedAck.Text = String.Empty
            End If
            ' The relationship is closed after its text is copied, so the form holds no reference
            ' to it.
            LateBoundCloseDown(relationship)
        Else
            'Ack Relationship ID doesn't exist
            If Me.Tribute.Acknowledgee IsNot Nothing AndAlso Me.Tribute.Acknowledgee.SelfAcknowledge Then
                Me.cbSelfAck.Checked = True
            End If
        End If
    End Sub

    Private Sub txtAckn_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAckn.GotFocus
        Me.ToolStripStatusLabel1.Text = "Press F7 to search for an acknowledgee"
    End Sub

    Private Sub txtAckn_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAckn.LostFocus
        Me.ToolStripStatusLabel1.Text = ""
    End Sub

    ''' <summary>
    ''' Combo item wrapping either a record tribute or the online tribute, with its display text and
    ''' ID.
    ''' </summary>
    Private Class TributeItem
        Private _tributeMessage As String
        Private _tributeID As Int32
        Public Sub New(ByVal t As ConstitData.CTribute)
            Me.Setup( _
                CStr(t.Fields(ConstitData.ETributeFields.eTributeDataFormDesc)), _
                CStr(t.Fields(ConstitData.ETributeFields.eTributeMessage)), _
                CInt(t.Fields(ConstitData.ETributeFields.eTributeID)))
        End Sub

        Public Sub New(ByVal tributeInfo As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation.TributeInformation)
            Me.Setup(tributeInfo.TributeType, tributeInfo.Description, tributeInfo.TributeID)
        End Sub

        ''' <summary>
        ''' The display text is the type, plus ": " and the message when there is one. For example,
        ''' type "In Memory" with message "for my mother" shows "In Memory: for my mother"; an empty
        ''' message shows just "In Memory".
        ''' </summary>
        Private Sub Setup(ByVal tributeType As String, ByVal message As String, ByVal id As Int32)
            Me._tributeMessage = tributeType
            If Len(message) > 0 Then
                Me._tributeMessage &= (": " & message)
            End If
            Me._tributeID = id
        End Sub

        Public ReadOnly Property TributeMessage() As String
            Get
                Return Me._tributeMessage
            End Get
        End Property

        Public ReadOnly Property TributeID() As Int32
            Get
                Return Me._tributeID
            End Get
        End Property

    End Class

    Private Sub cbSelfAck_CheckedChanged(sender As Object, e As EventArgs) Handles cbSelfAck.CheckedChanged
        ' Self-acknowledge disables the acknowledgee box and rebuilds its text from the online
        ' data, replacing any linked relationship text.
        Me.txtAckn.Enabled = Not Me.cbSelfAck.Checked
        Me.txtAckn.Text = BuildAcknowledgeeBlock()
    End Sub

    ''' <summary>
    ''' F7 in the acknowledgee box: lists the individual relationships of the honor/memorial record;
    ''' the one chosen becomes the linked acknowledgee.
    ''' </summary>
    Private Sub SearchForAckRelation()
        ' Without a record there are no relationships to list, so F7 does nothing.
        If Me.m_oRecord Is Nothing Then Exit Sub
        Dim relations As New ConstitData.CIndividuals2Class
        relations.Init(Me.Plugin.SessionContext, CInt(Me.m_oRecord.Fields(ERECORDSFields.eRecordsRecordID)), ConstitData.TopViewFilter_Individual2.bbTVFilteredView, Nothing, False)
        Dim list As New ListBox With {.Dock = DockStyle.Fill}
        ' Only each relationship's name and constituent ID are kept, so each object is closed
        ' right after it is read.
        For Each rel As ConstitData.CIndividual2 In relations
            list.Items.Add(New ComboBoxItem(CStr(rel.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2FullName)), CInt(rel.Fields(ConstitData.EINDIVIDUAL2Fields.eIndividual2ConstitID))))
            rel.CloseDown()
        Next
        relations.CloseDown()
        Using picker As New Form With {.Text = "Acknowledgee", .Size = New Size(320, 260), .StartPosition = FormStartPosition.CenterParent, .ShowInTaskbar = False}
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            picker.Controls.Add(list)
            picker.Controls.Add(ok)
            picker.AcceptButton = ok
            ' Double-clicking an entry sets DialogResult to OK, which closes the picker as if OK
            ' were pressed.
            AddHandler list.DoubleClick, Sub() picker.DialogResult = DialogResult.OK
            ' Closing with no entry selected changes nothing. A choice unchecks self-acknowledge
            ' and links that relationship.
            If picker.ShowDialog(Me) = DialogResult.OK AndAlso list.SelectedItem IsNot Nothing Then
                Me.cbSelfAck.Checked = False
                Me.LoadLinkedAckInfo(CType(list.SelectedItem, ComboBoxItem).id)
            End If
        End Using
    End Sub

End Class
