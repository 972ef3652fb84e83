Imports Eltelix.WebServices.Adapter.RE.LO.Data

''' <summary>
''' Links the designations of a gift to funds. Each row shows a designation (its write-in name or
''' its linked fund) and its amount; the user enters the fund's ID, and the fund's description is
''' looked up. OK writes the funds into Designations; Cancel leaves them as they were.
''' </summary>
<CLSCompliant(False)>
Public Class frm_SplitGifts
    Inherits System.Windows.Forms.Form

    Friend WithEvents GridDesignations As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    ''' <summary>
    ''' Column indexes follow the order of Columns.Add in InitializeComponent, and only the Fund ID
    ''' column is left editable.
    ''' </summary>
    Private Const COL_DESIGNATION As Integer = 0
    Private Const COL_AMOUNT As Integer = 1
    Private Const COL_FUNDID As Integer = 2
    Private Const COL_FUND As Integer = 3

    ''' <summary>
    ''' Must be set before the form loads, because fund lookups and the error message caption go
    ''' through it.
    ''' </summary>
    Public Property Plugin As Plugin
    Public Property Designations As GiftInformation.DesignationInformation()
    ''' <summary>
    ''' Printed after each amount, so 1234.5 with USD reads 1,234.50 USD, with separators following
    ''' the current culture.
    ''' </summary>
    Public Property ISO4217 As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frm_SplitGifts_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GridDesignations.Rows.Clear()
        If Designations Is Nothing Then Exit Sub
        For Each oDesignation As GiftInformation.DesignationInformation In Designations
            Dim sName As String = oDesignation.WriteInName
            ' Without a write-in name, the fund's description is shown, or an empty cell when no
            ' fund is linked.
            If String.IsNullOrEmpty(sName) Then sName = FundDescription(oDesignation.BackOfficeID)
            GridDesignations.Rows.Add(sName, String.Format("{0:N2} {1}", oDesignation.Amount, ISO4217), If(oDesignation.BackOfficeID > 0, CStr(oDesignation.BackOfficeID), ""), FundDescription(oDesignation.BackOfficeID))
        Next
    End Sub

    Private Function FundDescription(ByVal iFundID As Integer) As String
        ' An id of zero or less means no fund, so no lookup is made.
        If iFundID <= 0 Then Return ""
        Return Plugin.CommonCode.Fund_GetFundDescription(iFundID, Plugin.CommonCode.Fund_UseShortDesc())
    End Function

    Private Sub GridDesignations_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles GridDesignations.CellEndEdit
        If e.ColumnIndex = COL_FUNDID Then
            ' Val reads the leading number, so 12x looks up fund 12, while empty text gives 0 and
            ' clears the description.
            GridDesignations.Rows(e.RowIndex).Cells(COL_FUND).Value = FundDescription(CInt(Val(GridDesignations.Rows(e.RowIndex).Cells(COL_FUNDID).Value)))
        End If
    End Sub

    ''' <summary>
    ''' Every fund entered must exist; a designation without a fund stays unlinked.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        ' All rows are checked before any designation is written, so one unknown fund leaves every
        ' designation unchanged and the form open.
        For Each oRow As DataGridViewRow In GridDesignations.Rows
            Dim iFundID As Integer = CInt(Val(oRow.Cells(COL_FUNDID).Value))
            If iFundID > 0 AndAlso Len(FundDescription(iFundID)) = 0 Then
                MsgBox("Fund " & iFundID & " does not exist.", MsgBoxStyle.Exclamation, Plugin.SessionContext.MsgBoxCaption)
                Exit Sub
            End If
        Next
        ' Grid rows match designations by index, which holds because rows are added in array order
        ' and users cannot add or delete them.
        For i As Integer = 0 To Designations.Length - 1
            Dim iFundID As Integer = CInt(Val(GridDesignations.Rows(i).Cells(COL_FUNDID).Value))
            Designations(i).BackOfficeID = iFundID
            ' A write-in linked to a fund counts as handled.
            If iFundID > 0 AndAlso Not String.IsNullOrEmpty(Designations(i).WriteInName) Then Designations(i).WriteInNameProcessed = True
        Next
        ' OK has no DialogResult of its own, so the form closes only here, after the checks pass.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub InitializeComponent()
        Me.GridDesignations = New System.Windows.Forms.DataGridView()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        CType(Me.GridDesignations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.GridDesignations.AllowUserToAddRows = False
        Me.GridDesignations.AllowUserToDeleteRows = False
        Me.GridDesignations.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.GridDesignations.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.GridDesignations.Columns.Add("Designation", "Designation")
        Me.GridDesignations.Columns.Add("Amount", "Amount")
        Me.GridDesignations.Columns.Add("FundID", "Fund ID")
        Me.GridDesignations.Columns.Add("Fund", "Fund")
        Me.GridDesignations.Columns(COL_DESIGNATION).ReadOnly = True
        Me.GridDesignations.Columns(COL_AMOUNT).ReadOnly = True
        Me.GridDesignations.Columns(COL_FUND).ReadOnly = True
        Me.GridDesignations.Location = New System.Drawing.Point(12, 12)
        Me.GridDesignations.Name = "GridDesignations"
        Me.GridDesignations.RowHeadersVisible = False
        Me.GridDesignations.Size = New System.Drawing.Size(536, 220)
        Me.GridDesignations.TabIndex = 0
        Me.ButtonOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.ButtonOK.Location = New System.Drawing.Point(392, 240)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "OK"
        Me.ButtonCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(473, 240)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "Cancel"
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(560, 275)
        Me.Controls.Add(Me.GridDesignations)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.MinimizeBox = False
        Me.Name = "frm_SplitGifts"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Funds"
        CType(Me.GridDesignations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

End Class
