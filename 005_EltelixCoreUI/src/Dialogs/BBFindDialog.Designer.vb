Namespace Dialogs
    Partial Class BBFindDialog
        Inherits System.Windows.Forms.Form

        #Region "Windows Form Designer generated code "
        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents lblFindWhat As System.Windows.Forms.Label
        Friend WithEvents lblLookIn As System.Windows.Forms.Label
        Friend WithEvents lblMatch As System.Windows.Forms.Label
        Friend WithEvents chkMatchCase As System.Windows.Forms.CheckBox
        Friend WithEvents cboFind As System.Windows.Forms.ComboBox
        Friend WithEvents cboLookIn As System.Windows.Forms.ComboBox
        Friend WithEvents cboMatch As System.Windows.Forms.ComboBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents cmdClose As System.Windows.Forms.Button
        Friend WithEvents cmdFind As System.Windows.Forms.Button
        Friend WithEvents cboSearchDirection As System.Windows.Forms.ComboBox
        Friend WithEvents lblSearchDirection As System.Windows.Forms.Label

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.lblFindWhat = New System.Windows.Forms.Label()
            Me.lblLookIn = New System.Windows.Forms.Label()
            Me.lblMatch = New System.Windows.Forms.Label()
            Me.chkMatchCase = New System.Windows.Forms.CheckBox()
            Me.cboFind = New System.Windows.Forms.ComboBox()
            Me.cboLookIn = New System.Windows.Forms.ComboBox()
            Me.cboMatch = New System.Windows.Forms.ComboBox()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.cmdClose = New System.Windows.Forms.Button()
            Me.cmdFind = New System.Windows.Forms.Button()
            Me.cboSearchDirection = New System.Windows.Forms.ComboBox()
            Me.lblSearchDirection = New System.Windows.Forms.Label()
            Me.SuspendLayout()
            '
            'lblFindWhat
            '
            Me.lblFindWhat.Location = New System.Drawing.Point(7, 10)
            Me.lblFindWhat.Name = "lblFindWhat"
            Me.lblFindWhat.Size = New System.Drawing.Size(70, 18)
            Me.lblFindWhat.TabIndex = 0
            Me.lblFindWhat.Text = "Fi&nd what:"
            '
            'lblLookIn
            '
            Me.lblLookIn.Location = New System.Drawing.Point(7, 36)
            Me.lblLookIn.Name = "lblLookIn"
            Me.lblLookIn.Size = New System.Drawing.Size(70, 18)
            Me.lblLookIn.TabIndex = 2
            Me.lblLookIn.Text = "&Look in:"
            '
            'lblMatch
            '
            Me.lblMatch.Location = New System.Drawing.Point(7, 62)
            Me.lblMatch.Name = "lblMatch"
            Me.lblMatch.Size = New System.Drawing.Size(70, 18)
            Me.lblMatch.TabIndex = 4
            Me.lblMatch.Text = "Matc&h:"
            '
            'chkMatchCase
            '
            Me.chkMatchCase.Location = New System.Drawing.Point(221, 62)
            Me.chkMatchCase.Name = "chkMatchCase"
            Me.chkMatchCase.Size = New System.Drawing.Size(91, 16)
            Me.chkMatchCase.TabIndex = 6
            Me.chkMatchCase.Text = "Match &case"
            '
            'cboFind
            '
            Me.cboFind.Location = New System.Drawing.Point(76, 7)
            Me.cboFind.Name = "cboFind"
            Me.cboFind.Size = New System.Drawing.Size(236, 21)
            Me.cboFind.TabIndex = 1
            '
            'cboLookIn
            '
            Me.cboLookIn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboLookIn.Location = New System.Drawing.Point(76, 33)
            Me.cboLookIn.Name = "cboLookIn"
            Me.cboLookIn.Size = New System.Drawing.Size(236, 21)
            Me.cboLookIn.TabIndex = 3
            '
            'cboMatch
            '
            Me.cboMatch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboMatch.Location = New System.Drawing.Point(76, 59)
            Me.cboMatch.Name = "cboMatch"
            Me.cboMatch.Size = New System.Drawing.Size(139, 21)
            Me.cboMatch.TabIndex = 5
            '
            'Label1
            '
            Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.Label1.Location = New System.Drawing.Point(6, 114)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(306, 3)
            Me.Label1.TabIndex = 9
            '
            'cmdClose
            '
            Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.cmdClose.Location = New System.Drawing.Point(251, 124)
            Me.cmdClose.Name = "cmdClose"
            Me.cmdClose.Size = New System.Drawing.Size(60, 22)
            Me.cmdClose.TabIndex = 11
            Me.cmdClose.Text = "Cancel"
            '
            'cmdFind
            '
            Me.cmdFind.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.cmdFind.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.cmdFind.Location = New System.Drawing.Point(186, 124)
            Me.cmdFind.Name = "cmdFind"
            Me.cmdFind.Size = New System.Drawing.Size(60, 22)
            Me.cmdFind.TabIndex = 10
            Me.cmdFind.Text = "&Find Next"
            '
            'cboSearchDirection
            '
            Me.cboSearchDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboSearchDirection.Location = New System.Drawing.Point(76, 85)
            Me.cboSearchDirection.Name = "cboSearchDirection"
            Me.cboSearchDirection.Size = New System.Drawing.Size(139, 21)
            Me.cboSearchDirection.TabIndex = 8
            '
            'lblSearchDirection
            '
            Me.lblSearchDirection.Location = New System.Drawing.Point(7, 88)
            Me.lblSearchDirection.Name = "lblSearchDirection"
            Me.lblSearchDirection.Size = New System.Drawing.Size(70, 18)
            Me.lblSearchDirection.TabIndex = 7
            Me.lblSearchDirection.Text = "&Search:"
            '
            'BBFindDialog
            '
            Me.AcceptButton = Me.cmdFind
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.CancelButton = Me.cmdClose
            Me.ClientSize = New System.Drawing.Size(318, 152)
            Me.Controls.Add(Me.cboSearchDirection)
            Me.Controls.Add(Me.lblSearchDirection)
            Me.Controls.Add(Me.cmdFind)
            Me.Controls.Add(Me.cmdClose)
            Me.Controls.Add(Me.Label1)
            Me.Controls.Add(Me.cboMatch)
            Me.Controls.Add(Me.cboLookIn)
            Me.Controls.Add(Me.cboFind)
            Me.Controls.Add(Me.chkMatchCase)
            Me.Controls.Add(Me.lblMatch)
            Me.Controls.Add(Me.lblLookIn)
            Me.Controls.Add(Me.lblFindWhat)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "BBFindDialog"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Find"
            Me.ResumeLayout(False)

        End Sub 
        #End Region 

    End Class
End Namespace
