' Carries the type, name, description and custom content used to create a new part instance.
Imports RalsaTec.API.Parts

Namespace API.Parts
    Public Class NewPartInstanceArgs

        Public PartTypeId As Integer
        Public PartName As String
        Public Description As String
        Public CustomPartContent As Object

    End Class
End Namespace
