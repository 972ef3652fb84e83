Partial Class ctl_Signup
#Region " Windows Form Designer generated code "
    Friend WithEvents cboOrgDefaults As System.Windows.Forms.ComboBox
    Friend WithEvents btnAddNewIndDefaults As System.Windows.Forms.LinkLabel
    Friend WithEvents btnAddOrgDefaults As System.Windows.Forms.LinkLabel
    Friend WithEvents lblOrgDefaults As System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblIndDefaults As System.Windows.Forms.Label
    Friend WithEvents cboIndDefaults As System.Windows.Forms.ComboBox

    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.lblIndDefaults = New System.Windows.Forms.Label
        Me.cboIndDefaults = New System.Windows.Forms.ComboBox
        Me.cboOrgDefaults = New System.Windows.Forms.ComboBox
        Me.lblOrgDefaults = New System.Windows.Forms.Label
        Me.btnAddNewIndDefaults = New System.Windows.Forms.LinkLabel
        Me.btnAddOrgDefaults = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(5, 74)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(319, 18)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Constituent Code applied for all new constituents:"
        '
        'ComboBox1
        '
        Me.ComboBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.ComboBox1.Location = New System.Drawing.Point(23, 95)
        Me.ComboBox1.MaxLength = 100
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(216, 21)
        Me.ComboBox1.TabIndex = 10
        '
        'lblIndDefaults
        '
        Me.lblIndDefaults.AutoSize = True
        Me.lblIndDefaults.Location = New System.Drawing.Point(3, 134)
        Me.lblIndDefaults.Name = "lblIndDefaults"
        Me.lblIndDefaults.Size = New System.Drawing.Size(203, 13)
        Me.lblIndDefaults.TabIndex = 11
        Me.lblIndDefaults.Text = "Default Set applied to all new individuals: "
        '
        'cboIndDefaults
        '
        Me.cboIndDefaults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboIndDefaults.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIndDefaults.Location = New System.Drawing.Point(23, 155)
        Me.cboIndDefaults.MaxLength = 100
        Me.cboIndDefaults.Name = "cboIndDefaults"
        Me.cboIndDefaults.Size = New System.Drawing.Size(216, 21)
        Me.cboIndDefaults.TabIndex = 12
        '
        'cboOrgDefaults
        '
        Me.cboOrgDefaults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboOrgDefaults.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrgDefaults.Location = New System.Drawing.Point(23, 215)
        Me.cboOrgDefaults.MaxLength = 100
        Me.cboOrgDefaults.Name = "cboOrgDefaults"
        Me.cboOrgDefaults.Size = New System.Drawing.Size(216, 21)
        Me.cboOrgDefaults.TabIndex = 14
        '
        'lblOrgDefaults
        '
        Me.lblOrgDefaults.AutoSize = True
        Me.lblOrgDefaults.Location = New System.Drawing.Point(3, 194)
        Me.lblOrgDefaults.Name = "lblOrgDefaults"
        Me.lblOrgDefaults.Size = New System.Drawing.Size(216, 13)
        Me.lblOrgDefaults.TabIndex = 13
        '
        'btnAddNewIndDefaults
        '
        Me.btnAddNewIndDefaults.AutoSize = True
        Me.btnAddNewIndDefaults.Location = New System.Drawing.Point(265, 134)
        Me.btnAddNewIndDefaults.Name = "btnAddNewIndDefaults"
        Me.btnAddNewIndDefaults.Size = New System.Drawing.Size(51, 13)
        Me.btnAddNewIndDefaults.TabIndex = 17
        Me.btnAddNewIndDefaults.TabStop = True
        Me.btnAddNewIndDefaults.Text = "Add New"
        '
        'btnAddOrgDefaults
        '
        Me.btnAddOrgDefaults.AutoSize = True
        Me.btnAddOrgDefaults.Location = New System.Drawing.Point(265, 194)
        Me.btnAddOrgDefaults.Name = "btnAddOrgDefaults"
        Me.btnAddOrgDefaults.Size = New System.Drawing.Size(51, 13)
        Me.btnAddOrgDefaults.TabIndex = 18
        Me.btnAddOrgDefaults.TabStop = True
        Me.btnAddOrgDefaults.Text = "Add New"
        '
        'ctl_Signup
        '
        Me.Controls.Add(Me.btnAddOrgDefaults)
        Me.Controls.Add(Me.btnAddNewIndDefaults)
        Me.Controls.Add(Me.cboOrgDefaults)
        Me.Controls.Add(Me.lblOrgDefaults)
        Me.Controls.Add(Me.cboIndDefaults)
        Me.Controls.Add(Me.lblIndDefaults)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctl_Signup"
        Me.Size = New System.Drawing.Size(344, 251)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.ComboBox1, 0)
        Me.Controls.SetChildIndex(Me.lblIndDefaults, 0)
        Me.Controls.SetChildIndex(Me.cboIndDefaults, 0)
        Me.Controls.SetChildIndex(Me.lblOrgDefaults, 0)
        Me.Controls.SetChildIndex(Me.cboOrgDefaults, 0)
        Me.Controls.SetChildIndex(Me.btnAddNewIndDefaults, 0)
        Me.Controls.SetChildIndex(Me.btnAddOrgDefaults, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
