Partial Class frm_Tribute
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents btn_Cancel As System.Windows.Forms.Button
    Friend WithEvents btn_Ok As System.Windows.Forms.Button
    Friend WithEvents AxSuperEdit70Ex1 As AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper
    Friend WithEvents txtAckn As System.Windows.Forms.TextBox
    Friend WithEvents lblAckn As System.Windows.Forms.Label
    Friend WithEvents lblTribute As System.Windows.Forms.Label
    Friend WithEvents cboTribute As System.Windows.Forms.ComboBox
    Friend WithEvents lblHonMem As System.Windows.Forms.Label
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents txtHonMem As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxLinkedAck As System.Windows.Forms.TextBox
    Friend WithEvents LabelLinkedRecord As System.Windows.Forms.Label
    Friend WithEvents txtType As System.Windows.Forms.TextBox
    Friend WithEvents LabelTributeType As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents GroupBoxOnlineTributeInformation As System.Windows.Forms.GroupBox
    Friend WithEvents LabelWarning As System.Windows.Forms.Label
    Friend WithEvents GroupBoxLinkedTributeInformation As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxAcknowledgee As System.Windows.Forms.GroupBox
    Friend WithEvents LabelF7 As System.Windows.Forms.Label
    Friend WithEvents cbSelfAck As System.Windows.Forms.CheckBox
    Friend WithEvents LabelFullName As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Tribute))
        Me.PanelButtons = New System.Windows.Forms.Panel
        Me.btn_Cancel = New System.Windows.Forms.Button
        Me.btn_Ok = New System.Windows.Forms.Button
        Me.lblAckn = New System.Windows.Forms.Label
        Me.lblTribute = New System.Windows.Forms.Label
        Me.cboTribute = New System.Windows.Forms.ComboBox
        Me.lblHonMem = New System.Windows.Forms.Label
        Me.AxSuperEdit70Ex1 = New AxEltelix.PIA.RE7.LO_SCWrap.AxSEditWrapper
        Me.txtAckn = New System.Windows.Forms.TextBox
        Me.lblMessage = New System.Windows.Forms.Label
        Me.txtMessage = New System.Windows.Forms.TextBox
        Me.txtHonMem = New System.Windows.Forms.TextBox
        Me.LabelFullName = New System.Windows.Forms.Label
        Me.TextBoxLinkedAck = New System.Windows.Forms.TextBox
        Me.LabelLinkedRecord = New System.Windows.Forms.Label
        Me.txtType = New System.Windows.Forms.TextBox
        Me.LabelTributeType = New System.Windows.Forms.Label
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.GroupBoxOnlineTributeInformation = New System.Windows.Forms.GroupBox
        Me.LabelWarning = New System.Windows.Forms.Label
        Me.GroupBoxLinkedTributeInformation = New System.Windows.Forms.GroupBox
        Me.GroupBoxAcknowledgee = New System.Windows.Forms.GroupBox
        Me.cbSelfAck = New System.Windows.Forms.CheckBox
        Me.LabelF7 = New System.Windows.Forms.Label
        Me.PanelButtons.SuspendLayout()
        CType(Me.AxSuperEdit70Ex1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBoxOnlineTributeInformation.SuspendLayout()
        Me.GroupBoxLinkedTributeInformation.SuspendLayout()
        Me.GroupBoxAcknowledgee.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelButtons
        '
        Me.PanelButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelButtons.Controls.Add(Me.btn_Cancel)
        Me.PanelButtons.Controls.Add(Me.btn_Ok)
        Me.PanelButtons.Location = New System.Drawing.Point(0, 584)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(572, 43)
        Me.PanelButtons.TabIndex = 6
        '
        'btn_Cancel
        '
        Me.btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_Cancel.Location = New System.Drawing.Point(310, 9)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(76, 28)
        Me.btn_Cancel.TabIndex = 5
        Me.btn_Cancel.Text = "Cancel"
        '
        'btn_Ok
        '
        Me.btn_Ok.Location = New System.Drawing.Point(223, 9)
        Me.btn_Ok.Name = "btn_Ok"
        Me.btn_Ok.Size = New System.Drawing.Size(77, 28)
        Me.btn_Ok.TabIndex = 4
        Me.btn_Ok.Text = "OK"
        '
        'lblAckn
        '
        Me.lblAckn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAckn.Location = New System.Drawing.Point(10, 68)
        Me.lblAckn.Name = "lblAckn"
        Me.lblAckn.Size = New System.Drawing.Size(111, 27)
        Me.lblAckn.TabIndex = 8
        Me.lblAckn.Text = "Acknowledgee:"
        Me.lblAckn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTribute
        '
        Me.lblTribute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTribute.Location = New System.Drawing.Point(11, 59)
        Me.lblTribute.Name = "lblTribute"
        Me.lblTribute.Size = New System.Drawing.Size(110, 26)
        Me.lblTribute.TabIndex = 6
        Me.lblTribute.Text = "Tribute:"
        Me.lblTribute.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboTribute
        '
        Me.cboTribute.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTribute.BackColor = System.Drawing.SystemColors.Window
        Me.cboTribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTribute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboTribute.Location = New System.Drawing.Point(127, 64)
        Me.cboTribute.Name = "cboTribute"
        Me.cboTribute.Size = New System.Drawing.Size(395, 25)
        Me.cboTribute.TabIndex = 1
        '
        'lblHonMem
        '
        Me.lblHonMem.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHonMem.Location = New System.Drawing.Point(4, 22)
        Me.lblHonMem.Name = "lblHonMem"
        Me.lblHonMem.Size = New System.Drawing.Size(117, 26)
        Me.lblHonMem.TabIndex = 4
        Me.lblHonMem.Text = "Honor / Memorial:"
        Me.lblHonMem.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AxSuperEdit70Ex1
        '
        Me.AxSuperEdit70Ex1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AxSuperEdit70Ex1.Enabled = True
        Me.AxSuperEdit70Ex1.Location = New System.Drawing.Point(128, 22)
        Me.AxSuperEdit70Ex1.Name = "AxSuperEdit70Ex1"
        Me.AxSuperEdit70Ex1.OcxState = CType(resources.GetObject("AxSuperEdit70Ex1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxSuperEdit70Ex1.Size = New System.Drawing.Size(395, 26)
        Me.AxSuperEdit70Ex1.TabIndex = 0
        '
        'txtAckn
        '
        Me.txtAckn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAckn.BackColor = System.Drawing.SystemColors.Window
        Me.txtAckn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAckn.Location = New System.Drawing.Point(128, 68)
        Me.txtAckn.Multiline = True
        Me.txtAckn.Name = "txtAckn"
        Me.txtAckn.ReadOnly = True
        Me.txtAckn.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtAckn.Size = New System.Drawing.Size(395, 74)
        Me.txtAckn.TabIndex = 3
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(7, 117)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(114, 26)
        Me.lblMessage.TabIndex = 2
        Me.lblMessage.Text = "Message:"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMessage
        '
        Me.txtMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMessage.Location = New System.Drawing.Point(128, 119)
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(395, 22)
        Me.txtMessage.TabIndex = 9
        '
        'txtHonMem
        '
        Me.txtHonMem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHonMem.Location = New System.Drawing.Point(128, 62)
        Me.txtHonMem.Name = "txtHonMem"
        Me.txtHonMem.ReadOnly = True
        Me.txtHonMem.Size = New System.Drawing.Size(395, 22)
        Me.txtHonMem.TabIndex = 7
        '
        'LabelFullName
        '
        Me.LabelFullName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFullName.Location = New System.Drawing.Point(7, 60)
        Me.LabelFullName.Name = "LabelFullName"
        Me.LabelFullName.Size = New System.Drawing.Size(114, 27)
        Me.LabelFullName.TabIndex = 0
        Me.LabelFullName.Text = "Full Name:"
        Me.LabelFullName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBoxLinkedAck
        '
        Me.TextBoxLinkedAck.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxLinkedAck.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxLinkedAck.Location = New System.Drawing.Point(128, 149)
        Me.TextBoxLinkedAck.Multiline = True
        Me.TextBoxLinkedAck.Name = "TextBoxLinkedAck"
        Me.TextBoxLinkedAck.ReadOnly = True
        Me.TextBoxLinkedAck.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxLinkedAck.Size = New System.Drawing.Size(395, 74)
        Me.TextBoxLinkedAck.TabIndex = 9
        '
        'LabelLinkedRecord
        '
        Me.LabelLinkedRecord.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelLinkedRecord.Location = New System.Drawing.Point(10, 149)
        Me.LabelLinkedRecord.Name = "LabelLinkedRecord"
        Me.LabelLinkedRecord.Size = New System.Drawing.Size(111, 26)
        Me.LabelLinkedRecord.TabIndex = 10
        Me.LabelLinkedRecord.Text = "Linked Record:"
        Me.LabelLinkedRecord.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtType
        '
        Me.txtType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtType.Location = New System.Drawing.Point(128, 91)
        Me.txtType.Name = "txtType"
        Me.txtType.Size = New System.Drawing.Size(395, 22)
        Me.txtType.TabIndex = 8
        '
        'LabelTributeType
        '
        Me.LabelTributeType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTributeType.Location = New System.Drawing.Point(7, 89)
        Me.LabelTributeType.Name = "LabelTributeType"
        Me.LabelTributeType.Size = New System.Drawing.Size(114, 26)
        Me.LabelTributeType.TabIndex = 11
        Me.LabelTributeType.Text = "Tribute Type:"
        Me.LabelTributeType.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 634)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(572, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 13
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'GroupBoxOnlineTributeInformation
        '
        Me.GroupBoxOnlineTributeInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxOnlineTributeInformation.Controls.Add(Me.LabelWarning)
        Me.GroupBoxOnlineTributeInformation.Controls.Add(Me.LabelFullName)
        Me.GroupBoxOnlineTributeInformation.Controls.Add(Me.lblMessage)
        Me.GroupBoxOnlineTributeInformation.Controls.Add(Me.txtType)
        Me.GroupBoxOnlineTributeInformation.Controls.Add(Me.txtMessage)
        Me.GroupBoxOnlineTributeInformation.Controls.Add(Me.LabelTributeType)
        Me.GroupBoxOnlineTributeInformation.Controls.Add(Me.txtHonMem)
        Me.GroupBoxOnlineTributeInformation.Location = New System.Drawing.Point(14, 14)
        Me.GroupBoxOnlineTributeInformation.Name = "GroupBoxOnlineTributeInformation"
        Me.GroupBoxOnlineTributeInformation.Size = New System.Drawing.Size(543, 159)
        Me.GroupBoxOnlineTributeInformation.TabIndex = 14
        Me.GroupBoxOnlineTributeInformation.TabStop = False
        Me.GroupBoxOnlineTributeInformation.Text = "Online Tribute Information"
        '
        'LabelWarning
        '
        Me.LabelWarning.Location = New System.Drawing.Point(12, 18)
        Me.LabelWarning.Name = "LabelWarning"
        Me.LabelWarning.Size = New System.Drawing.Size(550, 42)
        Me.LabelWarning.TabIndex = 13
        Me.LabelWarning.Text = "You may modify the online tribute information prior to linking this tribute to an" & _
            " Honor / Memorial record. Once linked, this information cannot be modified."
        '
        'GroupBoxLinkedTributeInformation
        '
        Me.GroupBoxLinkedTributeInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxLinkedTributeInformation.Controls.Add(Me.AxSuperEdit70Ex1)
        Me.GroupBoxLinkedTributeInformation.Controls.Add(Me.lblHonMem)
        Me.GroupBoxLinkedTributeInformation.Controls.Add(Me.cboTribute)
        Me.GroupBoxLinkedTributeInformation.Controls.Add(Me.lblTribute)
        Me.GroupBoxLinkedTributeInformation.Location = New System.Drawing.Point(14, 187)
        Me.GroupBoxLinkedTributeInformation.Name = "GroupBoxLinkedTributeInformation"
        Me.GroupBoxLinkedTributeInformation.Size = New System.Drawing.Size(543, 101)
        Me.GroupBoxLinkedTributeInformation.TabIndex = 15
        Me.GroupBoxLinkedTributeInformation.TabStop = False
        Me.GroupBoxLinkedTributeInformation.Text = "Linked Tribute Information"
        '
        'GroupBoxAcknowledgee
        '
        Me.GroupBoxAcknowledgee.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxAcknowledgee.Controls.Add(Me.cbSelfAck)
        Me.GroupBoxAcknowledgee.Controls.Add(Me.LabelF7)
        Me.GroupBoxAcknowledgee.Controls.Add(Me.txtAckn)
        Me.GroupBoxAcknowledgee.Controls.Add(Me.lblAckn)
        Me.GroupBoxAcknowledgee.Controls.Add(Me.LabelLinkedRecord)
        Me.GroupBoxAcknowledgee.Controls.Add(Me.TextBoxLinkedAck)
        Me.GroupBoxAcknowledgee.Location = New System.Drawing.Point(14, 299)
        Me.GroupBoxAcknowledgee.Name = "GroupBoxAcknowledgee"
        Me.GroupBoxAcknowledgee.Size = New System.Drawing.Size(543, 258)
        Me.GroupBoxAcknowledgee.TabIndex = 16
        Me.GroupBoxAcknowledgee.TabStop = False
        Me.GroupBoxAcknowledgee.Text = "Acknowledgee"
        '
        'cbSelfAck
        '
        Me.cbSelfAck.AutoSize = True
        Me.cbSelfAck.Location = New System.Drawing.Point(128, 230)
        Me.cbSelfAck.Name = "cbSelfAck"
        Me.cbSelfAck.Size = New System.Drawing.Size(245, 21)
        Me.cbSelfAck.TabIndex = 12
        Me.cbSelfAck.Text = "Self-acknowledge Honor/Memorial"
        Me.cbSelfAck.UseVisualStyleBackColor = True
        '
        'LabelF7
        '
        Me.LabelF7.Location = New System.Drawing.Point(12, 21)
        Me.LabelF7.Name = "LabelF7"
        Me.LabelF7.Size = New System.Drawing.Size(550, 44)
        Me.LabelF7.TabIndex = 11
        Me.LabelF7.Text = "Press F7 in the Acknowledgee block to link to a Raiser's Edge record. A relationsh" & _
            "ip record will be automatically created for you if this information is not linke" & _
            "d."
        '
        'frm_Tribute
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(572, 656)
        Me.Controls.Add(Me.GroupBoxAcknowledgee)
        Me.Controls.Add(Me.GroupBoxLinkedTributeInformation)
        Me.Controls.Add(Me.GroupBoxOnlineTributeInformation)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.PanelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Tribute"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Link Tribute Information"
        Me.PanelButtons.ResumeLayout(False)
        CType(Me.AxSuperEdit70Ex1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBoxOnlineTributeInformation.ResumeLayout(False)
        Me.GroupBoxOnlineTributeInformation.PerformLayout()
        Me.GroupBoxLinkedTributeInformation.ResumeLayout(False)
        Me.GroupBoxAcknowledgee.ResumeLayout(False)
        Me.GroupBoxAcknowledgee.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
