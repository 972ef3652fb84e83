Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.BBInterfaces

''' <summary>
''' Base of the option pages that frm_Options shows. frm_Options sets Plugin, Options,
''' SessionContext and StringLocalizer when it creates a page, calls IsInvalid before it leaves the
''' page or saves, Save on OK and Closedown when it closes.
''' </summary>
<CLSCompliant(False)>
Public Class ctlPluginOptionBase
    Inherits System.Windows.Forms.UserControl

    Public Property Plugin As Plugin
    Public Property Options As Eltelix.WebServices.Adapter.RE.LO.Options
    Public Property SessionContext As IBBSessionContext
    Public Property StringLocalizer As RELibA.CStringLocalizer

    ''' <summary>
    ''' The text at the top of the page; each page sets it when it loads.
    ''' </summary>
    Friend WithEvents lblTop As System.Windows.Forms.Label

    Public Sub New()
        lblTop = New System.Windows.Forms.Label()
        lblTop.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        lblTop.Location = New System.Drawing.Point(5, 5)
        lblTop.Name = "lblTop"
        lblTop.Size = New System.Drawing.Size(390, 60)
        Controls.Add(lblTop)
    End Sub

    ''' <summary>
    ''' Writes the page's values into Options.
    ''' </summary>
    Public Overridable Sub Save()
    End Sub

    ''' <summary>
    ''' Releases what the page holds.
    ''' </summary>
    Public Overridable Sub Closedown()
    End Sub

    ''' <summary>
    ''' True when a value on the page cannot be saved; the page tells the user why.
    ''' </summary>
    Public Overridable Function IsInvalid() As Boolean
        Return False
    End Function

End Class
