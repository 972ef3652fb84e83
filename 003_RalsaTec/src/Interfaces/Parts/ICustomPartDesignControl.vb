Imports System

Namespace Interfaces.Parts
Public Interface ICustomPartDesignControl

    ''' <summary>
    ''' The host passed here gives the part access to Content, NetCommunity and API, as defined by
    ''' ICustomPartHost.
    ''' </summary>
    Sub Initialize(ByVal host As ICustomPartHost)

    '   this method is run when the content is created. Use this to programetically set the content if needed
    Sub OnLoadContent()

    '   this method is run when the content is saved. Use this to save the data that was entered into the part through the design control UI. The design control UI is not available for humans to view directly on the display control
    Function OnSaveContent(Optional ByVal bDialogIsClosing As Boolean = True) As Boolean

    ''' <summary>
    ''' Reports its outcome as a Boolean, as OnSaveContent does.
    ''' </summary>
    Function OnDeleteContent() As Boolean

    ReadOnly Property SelfScrolling As Boolean
    ReadOnly Property HelpURL As String
End Interface

End Namespace
