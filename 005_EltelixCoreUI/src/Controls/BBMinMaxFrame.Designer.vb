Namespace Controls
	Partial Public Class BBMinMaxFrame

#Region "Dispose"
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
				flushBrush()
			End If
			MyBase.Dispose(disposing)
		End Sub

#End Region

#Region "Component Designer generated code "
		' Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer
		' NOTE: The following procedure is required by the Windows Form Designer
		' It can be modified using the Windows Form Designer.  
		' Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.Name = "BBMinMaxFrame"
			Me.BackColor = Color.Transparent
			Me.ChildGap = 0
		End Sub
#End Region

	End Class

End Namespace
