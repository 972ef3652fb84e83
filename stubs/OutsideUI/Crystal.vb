' Stand-in for the Crystal Reports viewer control (CrystalDecisions.Windows.Forms.CrystalReportViewer),
' which 005's frm_CrystalViewer shows. The report engine is not here: the control shows the
' report source it is given (its file name) instead of the rendered report.
Namespace CrystalDecisions.Windows.Forms
    Public Class CrystalReportViewer
        Inherits System.Windows.Forms.Control
        Private mSource As Object

        Public Property ActiveViewIndex As Integer
        Public Property DisplayGroupTree As Boolean

        Public Property ReportSource As Object
            Get
                Return mSource
            End Get
            Set(ByVal Value As Object)
                mSource = Value
                Text = If(Value Is Nothing, "", CStr(Value))
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawString(Text, Font, System.Drawing.SystemBrushes.ControlText, 4, 4)
        End Sub
    End Class
End Namespace
