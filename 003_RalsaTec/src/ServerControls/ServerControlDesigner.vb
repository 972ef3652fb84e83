' Supplies design-time markup for these server controls: the design surface shows a fixed label, a
' line break and the control's full type name instead of the control's own output.
Imports System
Imports System.Web.UI
Imports System.Web.UI.Design
Imports System.ComponentModel
Namespace ServerControls
Public Class ServerControlDesigner
    Inherits ControlDesigner

    Public Overrides Function GetDesignTimeHtml() As String
        Dim childControls As Web.UI.ControlCollection = CType(Component, Web.UI.Control).Controls
        Return "MIVOTRA Extensions Control" & "<br>" & CType(Component, Web.UI.Control).GetType.FullName
    End Function

    Public Overrides Sub Initialize(ByVal component As IComponent)
        ' The throw happens only when the component is neither a Control nor an INamingContainer;
        ' either one alone is enough to pass.
        If Not TypeOf component Is Control And Not TypeOf component Is INamingContainer Then Throw New ArgumentException("Component must be a container control.", "component")
        MyBase.Initialize(component)
    End Sub


End Class
End Namespace
