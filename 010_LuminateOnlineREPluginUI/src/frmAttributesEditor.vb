' A dialog that lists the public entries of one attribute type's code table as check boxes and
' hands back the descriptions that end up checked. The argument constructor stores the current
' values, the type ID and the session context. On Load, a positive type ID sets the captions from
' the type's description and fills the list, pre-checking entries that match a current value.
' ButtonOK and Button1 both return OK and ButtonClose returns Cancel; the caller then reads
' AttributeValues. Entries left unchecked at load are also recorded in a hashtable keyed by type
' ID and upper-cased value.
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.RELibB
<System.CLSCompliant(False)> _
Public Class frmAttributesEditor
    Private oAT As CAttributeTypeServer
    Private m_oSessionContext As IBBSessionContext

    Private m_oCTS As CCodeTablesServer

    Private oAttrs() As String
    Private iTypeToView As Integer

    Private htRemoveTheseAttributes As Hashtable

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' AttributeData must not be Nothing whenever a code table gets loaded, because ValueIsChecked
    ''' reads its Length.
    ''' </summary>
    Public Sub New(ByVal AttributeData() As String, ByVal iAttributeTypeToView As Integer, ByVal oSessionContext As IBBSessionContext)
        Me.New()
        oAttrs = AttributeData
        iTypeToView = iAttributeTypeToView

        m_oSessionContext = oSessionContext
    End Sub
    Private Sub frmAttributesEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' A type ID of zero or less leaves the list empty and the captions unchanged.
            If iTypeToView > 0 Then

                If oAT Is Nothing Then
                    oAT = New CAttributeTypeServer
                    oAT.Init(m_oSessionContext)
                End If

                Dim sAttrName As String = oAT.GetAttributeTypeDescription(iTypeToView)
                Me.Text = "Attributes: " & sAttrName
                Me.LabelAttribType.Text = sAttrName

                Dim iCodeTableID As Integer = oAT.GetAttributeCodeTableID(iTypeToView)
                LoadCodeTableEntries(iCodeTableID)

            End If

        Finally
            ' The attribute type server is only needed during Load, so the reference is dropped in
            ' Finally even if a lookup throws.
            If Not oAT Is Nothing Then
                oAT = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Each stored value is trimmed and lower-cased, but sValue is only lower-cased. For example, a
    ''' stored " Gold " matches "gold", while a stored "Gold" does not match " Gold".
    ''' </summary>
    Private Function ValueIsChecked(ByVal sValue As String) As Boolean
        If oAttrs.Length > 0 Then
            For Each s As String In oAttrs
                If s.Trim.ToLower = sValue.ToLower Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' For example, type 12 with "Gold" gives "AttributeKey_12_GOLD". Values that differ only in
    ''' case share a key, so the ContainsKey check in LoadCodeTableEntries skips the second one.
    ''' </summary>
    Private Function BuildAttributeKey(ByVal AttributeTypeID As Integer, ByVal sAttributeValue As String) As String
        Return "AttributeKey_" & AttributeTypeID.ToString & "_" & UCase(sAttributeValue)
    End Function

    Private Sub LoadCodeTableEntries(ByVal iCodeTableID As Integer)
        Dim oTE As CTableEntry = Nothing
        Dim oTEs As CTableEntries = Nothing

        htRemoveTheseAttributes = New Hashtable

        oTEs = New CTableEntries

        ' A code table ID of zero or less adds no items, and the hashtable stays empty.
        If iCodeTableID > 0 Then
            oTEs.Init(m_oSessionContext, iCodeTableID)
            Try
                For Each oTE In oTEs
                    ' Only entries whose public field is true are listed. Every entry, listed or
                    ' not, is closed as soon as it has been read.
                    If oTE.Fields(ETableEntryFields.tbePUBLIC) Then
                        Me.CheckedListBox1.CheckOnClick = True
                        Dim sListItem As String = oTE.Fields(ETableEntryFields.tbeDescription)

                        If ValueIsChecked(sListItem) Then
                            Me.CheckedListBox1.Items.Add(sListItem, True)
                        Else
                            Me.CheckedListBox1.Items.Add(sListItem, False)

                            If Not htRemoveTheseAttributes.ContainsKey(BuildAttributeKey(iTypeToView, sListItem)) Then
                                htRemoveTheseAttributes.Add(BuildAttributeKey(iTypeToView, sListItem), sListItem)
                            End If

                        End If
                    End If
                    ' The entry is closed and set to Nothing on each pass, so Finally closes only
                    ' an entry that was still current when an exception was thrown.
                    oTE.CloseDown()
                    oTE = Nothing
                Next
            Finally
                If Not oTE Is Nothing Then
                    oTE.CloseDown()
                    oTE = Nothing
                End If
                If Not oTEs Is Nothing Then
                    oTEs.CloseDown()
                    oTEs = Nothing
                End If
            End Try
        End If
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Driven by the Select All box, so unticking that box clears every check, including the
    ''' pre-checked ones.
    ''' </summary>
    Private Sub SelectAll(ByVal bChecked As Boolean)
        For iItem As Integer = 0 To Me.CheckedListBox1.Items.Count - 1
            Me.CheckedListBox1.SetItemChecked(iItem, bChecked)
        Next
    End Sub

    Private Sub CheckBoxSelectAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxSelectAll.CheckedChanged
        SelectAll(Me.CheckBoxSelectAll.Checked)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Returns the checked descriptions in list order, or Nothing rather than an empty array when
    ''' none is checked, so callers must test for Nothing.
    ''' </summary>
    Public ReadOnly Property AttributeValues() As String()
        Get
            If Me.CheckedListBox1.CheckedItems.Count > 0 Then
                Dim saReturn(Me.CheckedListBox1.CheckedItems.Count - 1) As String
                For i As Integer = 0 To Me.CheckedListBox1.CheckedItems.Count - 1
                    saReturn(i) = Me.CheckedListBox1.CheckedItems(i).ToString
                Next
                Return saReturn
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Drops the attribute type server and closes the code tables server if either is still held
    ''' when the form closes.
    ''' </summary>
    Private Sub frmAttributesEditor_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not oAT Is Nothing Then
            oAT = Nothing
        End If
        If Not m_oCTS Is Nothing Then
            m_oCTS.CloseDown()
            m_oCTS = Nothing
        End If
    End Sub
End Class
