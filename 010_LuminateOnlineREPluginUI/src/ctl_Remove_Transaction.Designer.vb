<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.CLSCompliant(False)> _
Partial Class ctl_Remove_Transaction
    Inherits LuminateOnlineREPluginUI.ctlPluginOptionBase

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbRejectTransections = New System.Windows.Forms.GroupBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpToDate = New System.Windows.Forms.DateTimePicker()
        Me.dtpFromDate = New System.Windows.Forms.DateTimePicker()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.chkGift = New System.Windows.Forms.CheckBox()
        Me.chkConstituent = New System.Windows.Forms.CheckBox()
        Me.lblUnlinkRecords = New System.Windows.Forms.Label()
        Me.gbRejectTransections.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbRejectTransections
        '
        Me.gbRejectTransections.Controls.Add(Me.Panel3)
        Me.gbRejectTransections.Location = New System.Drawing.Point(4, 81)
        Me.gbRejectTransections.Margin = New System.Windows.Forms.Padding(4)
        Me.gbRejectTransections.Name = "gbRejectTransections"
        Me.gbRejectTransections.Padding = New System.Windows.Forms.Padding(4)
        Me.gbRejectTransections.Size = New System.Drawing.Size(507, 300)
        Me.gbRejectTransections.TabIndex = 14
        Me.gbRejectTransections.TabStop = False
        Me.gbRejectTransections.Text = "Reject transections from plugin"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.dtpToDate)
        Me.Panel3.Controls.Add(Me.dtpFromDate)
        Me.Panel3.Controls.Add(Me.btnRemove)
        Me.Panel3.Controls.Add(Me.chkGift)
        Me.Panel3.Controls.Add(Me.chkConstituent)
        Me.Panel3.Controls.Add(Me.lblUnlinkRecords)
        Me.Panel3.Location = New System.Drawing.Point(3, 27)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(501, 257)
        Me.Panel3.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(229, 136)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 17)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "To:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 136)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 17)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "From:"
        '
        'dtpToDate
        '
        Me.dtpToDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpToDate.Location = New System.Drawing.Point(264, 133)
        Me.dtpToDate.Name = "dtpToDate"
        Me.dtpToDate.Size = New System.Drawing.Size(135, 22)
        Me.dtpToDate.TabIndex = 15
        '
        'dtpFromDate
        '
        Me.dtpFromDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFromDate.Location = New System.Drawing.Point(69, 133)
        Me.dtpFromDate.Name = "dtpFromDate"
        Me.dtpFromDate.Size = New System.Drawing.Size(128, 22)
        Me.dtpFromDate.TabIndex = 14
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(69, 186)
        Me.btnRemove.Margin = New System.Windows.Forms.Padding(4)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(330, 28)
        Me.btnRemove.TabIndex = 13
        Me.btnRemove.Text = "Click to Reject Transections"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'chkGift
        '
        Me.chkGift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGift.Location = New System.Drawing.Point(22, 83)
        Me.chkGift.Margin = New System.Windows.Forms.Padding(4)
        Me.chkGift.Name = "chkGift"
        Me.chkGift.Size = New System.Drawing.Size(255, 25)
        Me.chkGift.TabIndex = 9
        Me.chkGift.Text = "Gifts and Registrations"
        Me.chkGift.UseVisualStyleBackColor = True
        '
        'chkConstituent
        '
        Me.chkConstituent.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConstituent.Location = New System.Drawing.Point(22, 43)
        Me.chkConstituent.Margin = New System.Windows.Forms.Padding(4)
        Me.chkConstituent.Name = "chkConstituent"
        Me.chkConstituent.Size = New System.Drawing.Size(255, 25)
        Me.chkConstituent.TabIndex = 8
        Me.chkConstituent.Text = "Constituents"
        Me.chkConstituent.UseVisualStyleBackColor = True
        '
        'lblUnlinkRecords
        '
        Me.lblUnlinkRecords.AutoSize = True
        Me.lblUnlinkRecords.Location = New System.Drawing.Point(17, 9)
        Me.lblUnlinkRecords.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUnlinkRecords.Name = "lblUnlinkRecords"
        Me.lblUnlinkRecords.Size = New System.Drawing.Size(166, 17)
        Me.lblUnlinkRecords.TabIndex = 7
        Me.lblUnlinkRecords.Text = "Select transections types"
        '
        'ctl_Remove_Transaction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbRejectTransections)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "ctl_Remove_Transaction"
        Me.Size = New System.Drawing.Size(533, 676)
        Me.Controls.SetChildIndex(Me.gbRejectTransections, 0)
        Me.gbRejectTransections.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbRejectTransections As System.Windows.Forms.GroupBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lblUnlinkRecords As System.Windows.Forms.Label
    Friend WithEvents chkGift As System.Windows.Forms.CheckBox
    Friend WithEvents chkConstituent As System.Windows.Forms.CheckBox
    Friend WithEvents dtpToDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFromDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
