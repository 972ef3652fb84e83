Imports Eltelix.PIA.RE7

''' <summary>
''' The plug-in as the host page and the helpers see it: the page it shows, the start-up calls
''' and the host's common code.
''' </summary>
Public Interface IPlugin
    ReadOnly Property DocumentName As String
    ReadOnly Property CommonCode As RELibB.CCommonCode
    Sub OnInit(ByRef oREHost As BBInterfaces.IBBShellHost)
    Sub OnPluginInfoInit(ByVal oSC As BBInterfaces.IBBSessionContext)
    Sub Load(ByRef oDoc As Object)
End Interface
