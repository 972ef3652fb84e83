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
