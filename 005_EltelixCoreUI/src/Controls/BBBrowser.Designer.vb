Namespace Controls

	Partial Class BBBrowser
		Inherits BBControlBase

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

		Public WithEvents AxWebBrowser1 As AxMicrosoft.PIA.IE.ShDocVw.AxWebBrowser

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BBBrowser))
			Me.AxWebBrowser1 = New AxMicrosoft.PIA.IE.ShDocVw.AxWebBrowser
			CType(Me.AxWebBrowser1, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'AxWebBrowser1
			'
			Me.AxWebBrowser1.Dock = System.Windows.Forms.DockStyle.None
			Me.AxWebBrowser1.Enabled = True
			Me.AxWebBrowser1.Location = New System.Drawing.Point(-100, 0)
			Me.AxWebBrowser1.OcxState = CType(resources.GetObject("AxWebBrowser1.OcxState"), System.Windows.Forms.AxHost.State)
			Me.AxWebBrowser1.Size = New System.Drawing.Size(100, 80)
			Me.AxWebBrowser1.TabIndex = 0
			'
			'ctlDynBrowser
			'
			Me.Controls.Add(Me.AxWebBrowser1)
			Me.Name = "ctlDynBrowser"
			CType(Me.AxWebBrowser1, System.ComponentModel.ISupportInitialize).EndInit()
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
