' Lets the user choose whether new and already linked Luminate Online constituents are saved to
' The Raiser's Edge automatically, and pick a constituent query whose records are excluded. Load
' copies ManualReviewSettings into the checkboxes and reloads any saved query by ID, and Save
' writes them back. The selected query lives in _selectedQuery and is only replaced through
' CurrentlySelectedQuery, whose setter closes and releases the previous COM object and refreshes
' the label. The exclusion panel is enabled only while existing-constituent auto-processing is
' checked. Disabling the panel clears the query, and Closedown releases whatever query is still
' held.
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.BBInterfaces

Public Class ctl_AutomaticProcessing
    Inherits ctlPluginOptionBase


#Region "Private consts"

    Private Const TOP_TEXT As String = "Select whether to manually review or automatically process new and updated constituents from Luminate Online."
    Private Const PROMPT_TITLE As String = "Automatic Processing"
    Private Const CONFIRM_AUTO_PROCESS_NEW As String = "New constituents that come from Luminate Online will be automatically saved to The Raiser's Edge without a manual review process." & vbCrLf & "Do you wish to proceed?"
    Private Const CONFIRM_AUTO_PROCESS_EXISTING As String = "Updates to constituents that are already linked in The Raiser's Edge will be automatically saved to The Raiser's Edge without a manual review process." & vbCrLf & "Do you wish to proceed?"

#End Region

#Region "Private fields"

    ''' <summary>
    ''' The control owns this query object and releases it when it is replaced or when Closedown
    ''' runs.
    ''' </summary>
    Private _selectedQuery As BBInterfaces.IBBDataObject = Nothing

#End Region

#Region "Private properties"

    Private Property CurrentlySelectedQuery() As BBInterfaces.IBBDataObject
        Get
            Return _selectedQuery
        End Get
        Set(value As BBInterfaces.IBBDataObject)
            ' Only a different object triggers release; reassigning the same instance must not
            ' close the query that stays in use.
            If _selectedQuery Is Nothing = False AndAlso _selectedQuery IsNot value Then
                _selectedQuery.CloseDown()
                If Runtime.InteropServices.Marshal.IsComObject(_selectedQuery) Then Runtime.InteropServices.Marshal.ReleaseComObject(_selectedQuery)
            End If
            _selectedQuery = value

            ' set the title
            lblExcludedRecords.Text = SelectedQueryName

        End Set
    End Property

    ''' <summary>
    ''' Returns the query's name field, or the placeholder text when no query is held.
    ''' </summary>
    Private ReadOnly Property SelectedQueryName() As String
        Get
            Dim selectedQ As Integer = Options.ManualReviewSettings.ManualReviewQueryID
            Dim name As String = "<None selected>"
            If CurrentlySelectedQuery Is Nothing = False Then
                name = CType(CurrentlySelectedQuery.Fields(Query.QUERY_NAME), String)
            End If

            Return name
        End Get
    End Property

#End Region

#Region "Life Cycle"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A cleared query is stored as ID 0, which Load treats as none because it only loads IDs above
    ''' 0.
    ''' </summary>
    Public Overrides Sub Save()
        ' The checkboxes mean "process automatically" and the settings mean "review", so each
        ' value is inverted; a checked box stores Review = False.
        Options.ManualReviewSettings.ReviewUnmatchedNewConstituents = Not chkAutoProcessNew.Checked
        Options.ManualReviewSettings.ReviewLinkedConstituents = Not chkAutoProcessExisting.Checked

        ' do something with the query
        Options.ManualReviewSettings.ManualReviewQueryID = If(CurrentlySelectedQuery Is Nothing, 0, _
                                                        CType(CurrentlySelectedQuery.Fields(Query.ID), Integer))
    End Sub

    Public Overrides Sub Closedown()
        ' Closes and drops the held query so the COM object is not kept after the control shuts
        ' down.
        If _selectedQuery Is Nothing = False Then
            _selectedQuery.CloseDown()
            Runtime.InteropServices.Marshal.ReleaseComObject(_selectedQuery)
            _selectedQuery = Nothing
        End If
        MyBase.Closedown()
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' This handles Click rather than CheckedChanged, so setting Checked in code (in Load or below)
    ''' does not prompt again; by the time Click runs, Checked already holds the new state.
    ''' </summary>
    Private Sub chkAutoProcessNew_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAutoProcessNew.Click
        If chkAutoProcessNew.Checked Then
            Dim response As Boolean = (MsgBox(CONFIRM_AUTO_PROCESS_NEW, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, PROMPT_TITLE) = MsgBoxResult.Yes)

            ' Answering No unchecks the box again; unchecking never asks for confirmation.
            chkAutoProcessNew.Checked = response
        End If
    End Sub

    Private Sub chkAutoProcessExisting_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAutoProcessExisting.Click
        ' if the user has checked it, ask for confirmation
        If chkAutoProcessExisting.Checked Then
            Dim response As Boolean = (MsgBox(CONFIRM_AUTO_PROCESS_EXISTING, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, PROMPT_TITLE) = MsgBoxResult.Yes)

            chkAutoProcessExisting.Checked = response
        End If

        ' Disabling the panel raises pnlExcludeRecords_EnabledChanged, which drops the exclusion
        ' query.
        pnlExcludeRecords.Enabled = chkAutoProcessExisting.Checked
    End Sub

    ''' <summary>
    ''' A disabled panel holds no query, so a later Save stores 0.
    ''' </summary>
    Private Sub pnlExcludeRecords_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pnlExcludeRecords.EnabledChanged
        ' clear the selected query when disabled
        If pnlExcludeRecords.Enabled = False Then
            CurrentlySelectedQuery = Nothing
        End If
    End Sub

    Private Sub ctl_AutomaticProcessing_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        lblTop.Text = TOP_TEXT

        ' Setting Checked here does not raise the Click handlers, so saved settings load without
        ' confirmation prompts.
        chkAutoProcessNew.Checked = (Not Options.ManualReviewSettings.ReviewUnmatchedNewConstituents)
        chkAutoProcessExisting.Checked = (Not Options.ManualReviewSettings.ReviewLinkedConstituents)

        ' decide whether the exclusion panel can be enabled
        pnlExcludeRecords.Enabled = chkAutoProcessExisting.Checked

        ' get the query to exclude from processing
        Dim query As Integer = Options.ManualReviewSettings.ManualReviewQueryID
        ' An ID of 0 means no exclusion query was saved.
        If query > 0 Then
            ' The query object must be initialised with the session before it can load a record by
            ' ID.
            Dim q As New REQUEX.CQueryObject
            With q
                .Init(Plugin.SessionContext)
                .Load(query)
            End With

            ' The setter takes ownership of the loaded query and shows its name.
            CurrentlySelectedQuery = CType(q, BBInterfaces.IBBDataObject)
        End If
    End Sub

    Private Sub lnkClearExclude_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkClearExclude.LinkClicked
        CurrentlySelectedQuery = Nothing
    End Sub

    Private Sub btnExcludeQuery_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExcludeQuery.Click
        'create a search screen to display constituent queries.
        Dim work As New RE7SearchScreen(Me.Plugin.SessionContext)

        ' define the search criteria based on the provided definition.
        Dim query As BBInterfaces.IBBDataObject = work.Show(BBInterfaces.bbSearchTypes.BB_SEARCH_TYPE_CONSTITUENT_QUERY, Sub(screen)
                                                                                                                             With screen
                                                                                                                                 .SearchOnLoad = True
                                                                                                                                 .CustomProperty("TYPE") = bbSearchTypes.BB_SEARCH_TYPE_CONSTITUENT
                                                                                                                                 ' Builds a one-element Integer array with lower
                                                                                                                                 ' bound 1, matching the index 1 used on the next
                                                                                                                                 ' line; passed as VALIDQUERYTYPES, it limits the
                                                                                                                                 ' choices to constituent queries.
                                                                                                                                 Dim validTypes As Array = Array.CreateInstance(GetType(Integer), {1}, {1})
                                                                                                                                 validTypes(1) = bbSearchTypes.BB_SEARCH_TYPE_CONSTITUENT
                                                                                                                                 .CustomProperty("VALIDQUERYTYPES") = validTypes
                                                                                                                             End With

                                                                                                                         End Sub)

        ' if a query was selected, set it
        If query Is Nothing = False Then
            ' A cancelled search returns Nothing and leaves the current selection as it was.
            CurrentlySelectedQuery = query
        End If
    End Sub

#End Region


End Class
