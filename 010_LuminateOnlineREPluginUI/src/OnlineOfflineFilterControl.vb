' Filters gift transactions by whether they are online or offline, using a two-node checkbox tree.
' The committed choice lives in validTypesList: Save copies the tree's checks into it, Setup
' copies it back to the tree, and Reset restores both options. Passes tests against the committed
' choice, while PassesTemp tests the live check state so counts can preview unsaved edits.
' Registrations are judged by their registration-fee gift. Every check change raises ReCount.
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Friend Class OnlineOfflineFilterControl
    Implements IGiftFilter

    Private validTypesList As New Generic.List(Of String)

    Private possiblePaymentTypesList As New Generic.List(Of String)

    Dim online As String = "Online transactions"
    Dim offline As String = "Offline transactions"

    ''' <summary>
    ''' Reads the live tree rather than the committed list: 0 means both are checked, 1 only online,
    ''' 2 only offline and 3 neither.
    ''' </summary>
    Public ReadOnly Property IsOnline As Integer
        Get
            If OnlineOfflineTreeView.Nodes(online).Checked AndAlso OnlineOfflineTreeView.Nodes(offline).Checked Then
                Return 0
            ElseIf OnlineOfflineTreeView.Nodes(online).Checked Then
                Return 1
            ElseIf OnlineOfflineTreeView.Nodes(offline).Checked Then
                Return 2
            Else
                Return 3
            End If
        End Get
    End Property

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' These two labels serve both as node keys and as list entries, so Nodes(online) lookups
        ' and Contains checks match. Starting with both entries valid makes the filter begin
        ' inactive.
        possiblePaymentTypesList.Add(online)
        possiblePaymentTypesList.Add(offline)
        validTypesList.AddRange(possiblePaymentTypesList)

        ' Add any initialization after the InitializeComponent() call.
        For Each pType As String In possiblePaymentTypesList
            Dim node As New TreeNode(pType)
            ' Setting Name lets the Nodes(String) indexer find this node by key.
            node.Name = pType
            OnlineOfflineTreeView.Nodes.Add(node)
        Next
    End Sub

    Public Function Passes(trans As GiftTransaction) As Boolean Implements IGiftFilter.Passes
        ' When inactive, both options are valid, so every gift passes. When neither is valid, the
        ' count is 0, not 2, so the filter is active and every gift fails.
        If Not IsActive() Then Return True
        Return PassesInternal(trans, validTypesList.Contains(online), validTypesList.Contains(offline))
    End Function

    Private Shared Function PassesInternal(gift As GiftTransaction, allowOnline As Boolean, allowOffline As Boolean)
        ' A gift counts as offline if its form name ends with "Offline Gift" or IsOnlineTransation
        ' equals 0; otherwise it is online. For example, a form named "Spring Offline Gift" with
        ' IsOnlineTransation 1 is offline. Or does not short-circuit, so both sides are evaluated.
        If ((Not String.IsNullOrWhiteSpace(gift.Gift.LuminateDonationFormName)) AndAlso gift.Gift.LuminateDonationFormName.EndsWith("Offline Gift")) _
            Or gift.IsOnlineTransation.Equals(0) Then
            Return allowOffline
        Else
            Return allowOnline
        End If
    End Function


    Public Function Passes(trans As TeamRaiserRegistrationTransaction) As Boolean Implements IGiftFilter.Passes
        Return Passes(trans.RegistrationFee)
    End Function

    Public Function Passes(trans As LOCalendarEventRegistrationTransaction) As Boolean Implements IGiftFilter.Passes
        Return Passes(trans.RegistrationFee)
    End Function

#Region "Member Functions"
    ''' <summary>
    ''' A count comparison suffices because Add and Remove never store duplicates, so a differing
    ''' count means at least one option is unchecked.
    ''' </summary>
    Public Function IsActive() As Boolean Implements IFilter.IsActive
        Return validTypesList.Count <> possiblePaymentTypesList.Count
    End Function

    Public Sub Reset() Implements IFilter.Reset

        validTypesList.Clear()
        validTypesList.AddRange(possiblePaymentTypesList)
    End Sub

    Public Sub Setup() Implements IFilter.Setup
        For Each node As TreeNode In OnlineOfflineTreeView.Nodes
            node.Checked = validTypesList.Contains(node.Name)
        Next
    End Sub

    Public Sub Save() Implements IFilter.Save
        For Each node As TreeNode In OnlineOfflineTreeView.Nodes
            Dim type = node.Name
            Dim isChecked = node.Checked
            ' Each node is applied individually, so after Save the list holds exactly the checked
            ' names.
            Change(type, isChecked)
        Next
    End Sub

    Friend Function Change(node As String, enabled As Boolean) As Boolean
        If enabled Then Add(node) Else Remove(node)
        Return enabled
    End Function

    Private Sub Remove(node As String)
        ' These guards keep the list free of duplicates, which IsActive relies on.
        If validTypesList.Contains(node) Then validTypesList.Remove(node)
    End Sub

    Private Sub Add(node As String)
        If Not validTypesList.Contains(node) Then validTypesList.Add(node)
    End Sub
#End Region

    ''' <summary>
    ''' There is no IsActive shortcut here, but with both boxes checked PassesInternal still passes
    ''' every gift.
    ''' </summary>
    Function PassesTemp(g As GiftTransaction) As Boolean Implements IGiftFilter.PassesTemp
        Return PassesInternal(g, OnlineOfflineTreeView.Nodes(online).Checked, OnlineOfflineTreeView.Nodes(offline).Checked)
    End Function

    Function PassesTemp(r As TeamRaiserRegistrationTransaction) As Boolean Implements IGiftFilter.PassesTemp
        Return PassesTemp(r.RegistrationFee)
    End Function

    Function PassesTemp(r As LOCalendarEventRegistrationTransaction) As Boolean Implements IGiftFilter.PassesTemp
        Return PassesTemp(r.RegistrationFee)
    End Function

    Public Event ReCount() Implements IFilter.ReCount

    ''' <summary>
    ''' AfterCheck fires once per toggled box, so listeners can recount using PassesTemp.
    ''' </summary>
    Public Sub SelectionChange() Handles OnlineOfflineTreeView.AfterCheck
        RaiseEvent ReCount()
    End Sub

End Class
