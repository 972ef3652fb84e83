Namespace Controls

Partial Class BBToolbar
  Inherits BBStacker

  Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      ' The menu's handler is released, so a toolbar attached later can claim it.
      If Not (mMainMenu Is Nothing) AndAlso mMainMenu.Handler.Toolbar Is Me Then mMainMenu.Handler.Toolbar = Nothing
      mMainMenu = Nothing

      If Not (components Is Nothing) Then
        components.Dispose()
      End If
      If Not (_Buttons Is Nothing) Then
        _Buttons.Clear()
      End If
      Controls.Clear()
    End If

    MyBase.Dispose(disposing)

  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    '
    'BBToolbar
    '
    SuspendLayout()
    ControlCanBeSelected = False
    AutoSize = True
    BreakGap = 1
    ChildGap = 1
    DockPadding.Bottom = 1
    DockPadding.Top = 1
    MaxBreaks = 2
    Name = "BBToolbar"
    Size = New System.Drawing.Size(216, 32)
    StackVertically = False
    AllowChildSizing = False
    ResumeLayout()

  End Sub

End Class

End Namespace
