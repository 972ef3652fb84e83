Namespace CrystalViewer
Public Class frm_CrystalViewer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public WriteOnly Property ReportFile() As String
        Set(ByVal Value As String)
            Me.CrystalReportViewer1.ReportSource = Value
        End Set
    End Property

End Class
End Namespace
