<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.CLSCompliant(False)> _
Partial Class frm_transaction_details
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBoxNetCommDetails = New System.Windows.Forms.GroupBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.LinkLabelPageLink = New System.Windows.Forms.LinkLabel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.LabelNetCommunityUser = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.LabelTransactionDate = New System.Windows.Forms.Label()
        Me.GroupBoxDetails = New System.Windows.Forms.GroupBox()
        Me.LabelDownloadDate = New System.Windows.Forms.Label()
        Me.LabelDownloadUser = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.LabelCheckOutDate = New System.Windows.Forms.Label()
        Me.LabelCheckOutUser = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.LabelMIVOTRAPart = New System.Windows.Forms.Label()
        Me.GroupBoxNetCommDetails.SuspendLayout()
        Me.GroupBoxDetails.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBoxNetCommDetails
        '
        Me.GroupBoxNetCommDetails.Controls.Add(Me.LabelMIVOTRAPart)
        Me.GroupBoxNetCommDetails.Controls.Add(Me.Label14)
        Me.GroupBoxNetCommDetails.Controls.Add(Me.Label13)
        Me.GroupBoxNetCommDetails.Controls.Add(Me.LinkLabelPageLink)
        Me.GroupBoxNetCommDetails.Controls.Add(Me.Label18)
        Me.GroupBoxNetCommDetails.Controls.Add(Me.LabelNetCommunityUser)
        Me.GroupBoxNetCommDetails.Controls.Add(Me.Label10)
        Me.GroupBoxNetCommDetails.Controls.Add(Me.Label9)
        Me.GroupBoxNetCommDetails.Controls.Add(Me.LabelTransactionDate)
        Me.GroupBoxNetCommDetails.Location = New System.Drawing.Point(11, 6)
        Me.GroupBoxNetCommDetails.Name = "GroupBoxNetCommDetails"
        Me.GroupBoxNetCommDetails.Size = New System.Drawing.Size(406, 146)
        Me.GroupBoxNetCommDetails.TabIndex = 12
        Me.GroupBoxNetCommDetails.TabStop = False
        Me.GroupBoxNetCommDetails.Text = "RELO Details"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(21, 104)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(100, 13)
        Me.Label14.TabIndex = 16
        Me.Label14.Text = "RELO Part:"
        '
        'Label13
        '
        Me.Label13.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label13.Location = New System.Drawing.Point(7, 20)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(393, 33)
        Me.Label13.TabIndex = 15
        Me.Label13.Text = "The following details were provided by Luminate including who, when, and where thi" & _
    "s transaction was recorded."
        '
        'LinkLabelPageLink
        '
        Me.LinkLabelPageLink.AutoSize = True
        Me.LinkLabelPageLink.Location = New System.Drawing.Point(127, 87)
        Me.LinkLabelPageLink.Name = "LinkLabelPageLink"
        Me.LinkLabelPageLink.Size = New System.Drawing.Size(41, 13)
        Me.LinkLabelPageLink.TabIndex = 14
        Me.LinkLabelPageLink.TabStop = True
        Me.LinkLabelPageLink.Text = "Page 1"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(15, 87)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(106, 13)
        Me.Label18.TabIndex = 13
        Me.Label18.Text = "RELO Page:"
        '
        'LabelNetCommunityUser
        '
        Me.LabelNetCommunityUser.AutoSize = True
        Me.LabelNetCommunityUser.Location = New System.Drawing.Point(126, 71)
        Me.LabelNetCommunityUser.Name = "LabelNetCommunityUser"
        Me.LabelNetCommunityUser.Size = New System.Drawing.Size(53, 13)
        Me.LabelNetCommunityUser.TabIndex = 12
        Me.LabelNetCommunityUser.Text = "Unknown"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(18, 71)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(103, 13)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "RELO User:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(29, 55)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(92, 13)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Transaction Date:"
        '
        'LabelTransactionDate
        '
        Me.LabelTransactionDate.AutoSize = True
        Me.LabelTransactionDate.Location = New System.Drawing.Point(127, 55)
        Me.LabelTransactionDate.Name = "LabelTransactionDate"
        Me.LabelTransactionDate.Size = New System.Drawing.Size(65, 13)
        Me.LabelTransactionDate.TabIndex = 4
        Me.LabelTransactionDate.Text = "09/21/2006"
        '
        'GroupBoxDetails
        '
        Me.GroupBoxDetails.Controls.Add(Me.LabelDownloadDate)
        Me.GroupBoxDetails.Controls.Add(Me.LabelDownloadUser)
        Me.GroupBoxDetails.Controls.Add(Me.Label20)
        Me.GroupBoxDetails.Controls.Add(Me.Label21)
        Me.GroupBoxDetails.Controls.Add(Me.LabelCheckOutDate)
        Me.GroupBoxDetails.Controls.Add(Me.LabelCheckOutUser)
        Me.GroupBoxDetails.Controls.Add(Me.Label12)
        Me.GroupBoxDetails.Controls.Add(Me.Label11)
        Me.GroupBoxDetails.Location = New System.Drawing.Point(11, 160)
        Me.GroupBoxDetails.Name = "GroupBoxDetails"
        Me.GroupBoxDetails.Size = New System.Drawing.Size(406, 117)
        Me.GroupBoxDetails.TabIndex = 13
        Me.GroupBoxDetails.TabStop = False
        Me.GroupBoxDetails.Text = "Transaction Details"
        '
        'LabelDownloadDate
        '
        Me.LabelDownloadDate.AutoSize = True
        Me.LabelDownloadDate.Location = New System.Drawing.Point(216, 40)
        Me.LabelDownloadDate.Name = "LabelDownloadDate"
        Me.LabelDownloadDate.Size = New System.Drawing.Size(65, 13)
        Me.LabelDownloadDate.TabIndex = 14
        Me.LabelDownloadDate.Text = "09/21/2006"
        '
        'LabelDownloadUser
        '
        Me.LabelDownloadUser.AutoSize = True
        Me.LabelDownloadUser.Location = New System.Drawing.Point(216, 25)
        Me.LabelDownloadUser.Name = "LabelDownloadUser"
        Me.LabelDownloadUser.Size = New System.Drawing.Size(57, 13)
        Me.LabelDownloadUser.TabIndex = 13
        Me.LabelDownloadUser.Text = "Supervisor"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(46, 40)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(164, 13)
        Me.Label20.TabIndex = 12
        Me.Label20.Text = "Transaction was downloaded on:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(47, 25)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(163, 13)
        Me.Label21.TabIndex = 11
        Me.Label21.Text = "Transaction was downloaded by:"
        '
        'LabelCheckOutDate
        '
        Me.LabelCheckOutDate.AutoSize = True
        Me.LabelCheckOutDate.Location = New System.Drawing.Point(216, 77)
        Me.LabelCheckOutDate.Name = "LabelCheckOutDate"
        Me.LabelCheckOutDate.Size = New System.Drawing.Size(65, 13)
        Me.LabelCheckOutDate.TabIndex = 7
        Me.LabelCheckOutDate.Text = "09/21/2006"
        '
        'LabelCheckOutUser
        '
        Me.LabelCheckOutUser.AutoSize = True
        Me.LabelCheckOutUser.Location = New System.Drawing.Point(216, 62)
        Me.LabelCheckOutUser.Name = "LabelCheckOutUser"
        Me.LabelCheckOutUser.Size = New System.Drawing.Size(57, 13)
        Me.LabelCheckOutUser.TabIndex = 6
        Me.LabelCheckOutUser.Text = "Supervisor"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 77)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(204, 13)
        Me.Label12.TabIndex = 3
        Me.Label12.Text = "Transaction has been checked out since:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(26, 62)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(184, 13)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Transaction currently checked out to:"
        '
        'ButtonOk
        '
        Me.ButtonOk.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonOk.Location = New System.Drawing.Point(186, 330)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOk.TabIndex = 14
        Me.ButtonOk.Text = "OK"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(6, 6)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(437, 318)
        Me.TabControl1.TabIndex = 15
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBoxNetCommDetails)
        Me.TabPage1.Controls.Add(Me.GroupBoxDetails)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(429, 292)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Origin Information"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DataGridView1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(429, 292)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Transactions"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(3, 3)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(423, 286)
        Me.DataGridView1.TabIndex = 0
        '
        'LabelMIVOTRAPart
        '
        Me.LabelMIVOTRAPart.AutoSize = True
        Me.LabelMIVOTRAPart.Location = New System.Drawing.Point(127, 104)
        Me.LabelMIVOTRAPart.Name = "LabelMIVOTRAPart"
        Me.LabelMIVOTRAPart.Size = New System.Drawing.Size(35, 13)
        Me.LabelMIVOTRAPart.TabIndex = 17
        Me.LabelMIVOTRAPart.Text = "Part 1"
        '
        'frm_transaction_details
        '
        Me.AcceptButton = Me.ButtonOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonOk
        Me.ClientSize = New System.Drawing.Size(449, 365)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ButtonOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frm_transaction_details"
        Me.Text = "Transaction Details"
        Me.GroupBoxNetCommDetails.ResumeLayout(False)
        Me.GroupBoxNetCommDetails.PerformLayout()
        Me.GroupBoxDetails.ResumeLayout(False)
        Me.GroupBoxDetails.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBoxNetCommDetails As System.Windows.Forms.GroupBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents LinkLabelPageLink As System.Windows.Forms.LinkLabel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents LabelNetCommunityUser As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents LabelTransactionDate As System.Windows.Forms.Label
    Friend WithEvents GroupBoxDetails As System.Windows.Forms.GroupBox
    Friend WithEvents LabelDownloadDate As System.Windows.Forms.Label
    Friend WithEvents LabelDownloadUser As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents LabelCheckOutDate As System.Windows.Forms.Label
    Friend WithEvents LabelCheckOutUser As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents LabelMIVOTRAPart As System.Windows.Forms.Label
End Class
