Imports System.Reflection
Imports System.IO
Imports System.Runtime.InteropServices

Imports LuminatePluginBase
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.REVBAMT
Imports Eltelix.PIA.RE7.BBInterfaces

Namespace LuminateOnlineREPlugin

Partial Public Class [PluginHost]

    ' These GUIDs provide the COM identity for this class
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "7C6EC89B-B026-434C-A397-938DF0818F37"
    Public Const InterfaceId As String = "08288BD7-6BAD-4667-9FF7-DF1D9B687FBF"
    Public Const EventsId As String = "9A971418-3A14-4416-A696-0A1F0EAC18BD"

#Region "Consts"
    Private Const _pluginName As String = "Luminate Online"
    Private Const _headerCaption As String = "Luminate Online"
#End Region

End Class

End Namespace
