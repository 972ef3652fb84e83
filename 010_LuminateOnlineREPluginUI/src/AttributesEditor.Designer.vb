<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AttributesEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AttributesEditor))
        Me.LabelName = New System.Windows.Forms.Label
        Me.GridAttributes = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        CType(Me.GridAttributes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelName
        '
        Me.LabelName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelName.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelName.Location = New System.Drawing.Point(0, 0)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(328, 23)
        Me.LabelName.TabIndex = 0
        Me.LabelName.Text = "Label1"
        Me.LabelName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GridAttributes
        '
        Me.GridAttributes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridAttributes.Enabled = True
        Me.GridAttributes.Location = New System.Drawing.Point(3, 26)
        Me.GridAttributes.Name = "GridAttributes"
        Me.GridAttributes.OcxState = CType(resources.GetObject("GridAttributes.OcxState"), System.Windows.Forms.AxHost.State)
        Me.GridAttributes.Size = New System.Drawing.Size(322, 145)
        Me.GridAttributes.TabIndex = 5
        '
        'AttributesEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GridAttributes)
        Me.Controls.Add(Me.LabelName)
        Me.Name = "AttributesEditor"
        Me.Size = New System.Drawing.Size(328, 184)
        CType(Me.GridAttributes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Private WithEvents GridAttributes As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper

End Class
