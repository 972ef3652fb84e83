Namespace Dialogs
Partial Class BBCustomColumnControl

    Private WithEvents tbiMoveUp As Eltelix.CoreUI.BBComHandlers.BBComTBItem
    Private WithEvents tvColumns As Eltelix.CoreUI.Controls.BBTreeView
    Private WithEvents Container2 As Eltelix.CoreUI.Controls.BBGroupBox
    Private WithEvents Container3 As Eltelix.CoreUI.Controls.BBGroupBox
    Private WithEvents tbiMoveDown As Eltelix.CoreUI.BBComHandlers.BBComTBItem

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Container2 = New Eltelix.CoreUI.Controls.BBGroupBox
        Me.Container3 = New Eltelix.CoreUI.Controls.BBGroupBox
        Me.tvColumns = New Eltelix.CoreUI.Controls.BBTreeView
        Me.tbiMoveDown = New Eltelix.CoreUI.BBComHandlers.BBComTBItem
        Me.tbiMoveUp = New Eltelix.CoreUI.BBComHandlers.BBComTBItem
        Me.SuspendLayout()
        Me.Container2.SuspendLayout()
        '
        'BBCustomColumnControl
        '
        Me.UseThemeClass = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None
        Me.ChildGap = 3
        '
        'Container2
        '
        Me.Container2.Controls.Add(Me.tvColumns)
        Me.Container2.UseThemeClass = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.TreeView
        Me.Container2.BackColor = System.Drawing.SystemColors.Window
        Me.Container2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Container2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Container2.ChildGap = 3
        '
        'tvColumns
        '
        Me.tvColumns.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvColumns.BackColor = System.Drawing.SystemColors.Window
        Me.tvColumns.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tvColumns.RootNode.CheckBoxStyle = Eltelix.CoreUI.Controls.BBTreeView.BBTreeNode.BBTreeNodeCheckStyle.Checkbox
        Me.tvColumns.FullRowSelect = False
        Me.tvColumns.HideSelection = True
        Me.tvColumns.MinItemHeight = 18
        Me.tvColumns.ShowLines = False
        Me.tvColumns.ShowRootLines = False
        '
        'Container3
        '
        Me.Container3.Controls.Add(Me.tbiMoveUp)
        Me.Container3.Controls.Add(Me.tbiMoveDown)
        Me.Container3.UseThemeClass = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None
        Me.Container3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Container3.Width = 24
        Me.Container3.ChildGap = 3
        '
        'tbiMoveDown
        '
        Me.tbiMoveDown.FixedSize = New System.Drawing.Size(24, 0)
        Me.tbiMoveDown.Dock = System.Windows.Forms.DockStyle.Top
        '
        'tbiMoveUp
        '
        Me.tbiMoveUp.FixedSize = New System.Drawing.Size(24, 0)
        Me.tbiMoveUp.Dock = System.Windows.Forms.DockStyle.Top
        '
        'BBCustomColumnControl
        '
        Me.Controls.Add(Me.Container2)
        Me.Controls.Add(Me.Container3)
        Me.Name = "BBCustomColumnControl"
        Me.Container3.ResumeLayout(False)
        Me.Container2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
