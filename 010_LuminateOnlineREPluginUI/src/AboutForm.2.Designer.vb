<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
    Friend WithEvents ButtonClose As Button
End Class
