Namespace Dialogs

Partial Class SQLFolderBrowser
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso Not components Is Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents sdbBrowse As Eltelix.CoreUI.Controls.SQLDirBrowse
	Friend WithEvents sbrBrowse As System.Windows.Forms.StatusBar
	Friend WithEvents lblDiv As System.Windows.Forms.Label

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SQLFolderBrowser))
		Me.sdbBrowse = New Eltelix.CoreUI.Controls.SQLDirBrowse
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.sbrBrowse = New System.Windows.Forms.StatusBar
		Me.lblDiv = New System.Windows.Forms.Label
		Me.SuspendLayout()
		' 
		' sdbBrowse
		' 
		Me.sdbBrowse.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles))
		Me.sdbBrowse.Location = New System.Drawing.Point(6, 6)
		Me.sdbBrowse.Name = "sdbBrowse"
		Me.sdbBrowse.Size = New System.Drawing.Size(329, 228)
		Me.sdbBrowse.SQLServer = Nothing
		Me.sdbBrowse.SQLConnection = Nothing
		Me.sdbBrowse.TabIndex = 0
		' 
		' cmdOK
		' 
		Me.cmdOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdOK.Location = New System.Drawing.Point(220, 240)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(56, 22)
		Me.cmdOK.TabIndex = 1
		Me.cmdOK.Text = "OK"
		' 
		' cmdCancel
		' 
		Me.cmdCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(280, 240)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(56, 22)
		Me.cmdCancel.TabIndex = 2
		Me.cmdCancel.Text = "Cancel"
		' 
		' sbrBrowse
		' 
		Me.sbrBrowse.Location = New System.Drawing.Point(0, 272)
		Me.sbrBrowse.Name = "sbrBrowse"
		Me.sbrBrowse.Size = New System.Drawing.Size(342, 19)
		Me.sbrBrowse.TabIndex = 4
		' 
		' lblDiv
		' 
		Me.lblDiv.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblDiv.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.lblDiv.Location = New System.Drawing.Point(0, 269)
		Me.lblDiv.Name = "lblDiv"
		Me.lblDiv.Size = New System.Drawing.Size(342, 3)
		Me.lblDiv.TabIndex = 5
		Me.lblDiv.Text = "Label1"
		' 
		' SQLFolderBrowser
		' 
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(342, 291)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblDiv, Me.sbrBrowse, Me.cmdCancel, Me.cmdOK, Me.sdbBrowse})
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(350, 300)
		Me.Name = "SQLFolderBrowser"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.ResumeLayout(False)
	End Sub

#End Region

End Class

End Namespace
