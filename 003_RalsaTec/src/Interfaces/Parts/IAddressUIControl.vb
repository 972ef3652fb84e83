' Address entry control: it loads from an optional Address that defaults to Nothing, sets up
' validators in ValidationGroup, and ProcessAddress returns an Address.
Namespace Interfaces.Parts
Public Interface IAddressUIControl
    Sub LoadAddressControl(Optional ByVal InitialValues As RalsaTec.API.DataObjects.Address = Nothing)
    Function ProcessAddress() As RalsaTec.API.DataObjects.Address
    Sub SetupValidators()
    Property ValidationGroup() As String
End Interface
End Namespace
