Namespace Dialogs.MSSQL
	<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
	Partial Class SQLServerDatabaseForm
		Inherits Eltelix.CoreUI.Dialogs.BBDialog

		'Form overrides dispose to clean up the component list.
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		Friend WithEvents DatabaseLst As System.Windows.Forms.ListBox
		Friend WithEvents DBToolTip As System.Windows.Forms.ToolTip

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.DatabaseLst = New System.Windows.Forms.ListBox
            Me.DBToolTip = New System.Windows.Forms.ToolTip(Me.components)
            Me.SuspendLayout()
            '
            'CustomBtn
            '
            Me.CustomBtn.TabIndex = 3
            '
            'CancelBtn
            '
            Me.CancelBtn.Location = New System.Drawing.Point(198, 10)
            Me.CancelBtn.TabIndex = 2
            '
            'OKBtn
            '
            Me.OKBtn.Location = New System.Drawing.Point(140, 10)
            Me.OKBtn.TabIndex = 1
            '
            'DatabaseLst
            '
            Me.DatabaseLst.Location = New System.Drawing.Point(6, 67)
            Me.DatabaseLst.Name = "DatabaseLst"
            Me.DatabaseLst.Size = New System.Drawing.Size(244, 160)
            Me.DatabaseLst.TabIndex = 0
            '
            'SQLServerDatabaseForm
            '
            Me.AcceptButton = Me.OKBtn
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(256, 273)
            Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.DatabaseLst})
            Me.Description = "The following Eltelix databases are available on %1."
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MinimumSize = New System.Drawing.Size(184, 184)
            Me.Name = "SQLServerDatabaseForm"
            Me.ShowInTaskbar = False
            Me.ShowPictureBox = False
            Me.Text = "SQL Server Databases"
            Me.Title = "Select Database"
            Me.TopPanelHeight = 60
            Me.ResumeLayout(False)

        End Sub

	End Class
End Namespace
