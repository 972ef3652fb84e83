' Defines an attribute that carries three strings, a transaction type identifier, a display name
' and a configuration key, fixed at construction and exposed only through read-only properties.
Imports System
Imports System.Web.UI
Namespace Utility

Public Class CustomLinkAttribute
    Inherits Attribute
    Private mTransTypeGuid As String
    Private msDisplayName As String
    Private msConfigKey As String

    ''' <summary>
    ''' Values are stored exactly as given with no checks, so null or empty strings pass through to
    ''' the properties.
    ''' </summary>
    Public Sub New(ByVal TransactionTypeGuid As String, ByVal DisplayName As String, ByVal ConfigKey As String)
        Me.mTransTypeGuid = TransactionTypeGuid
        Me.msDisplayName = DisplayName
        Me.msConfigKey = ConfigKey
    End Sub


    Public ReadOnly Property TransactionTypeGuid() As String
        Get
            Return mTransTypeGuid
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return msDisplayName
        End Get
    End Property

    Public ReadOnly Property ConfigKey() As String
        Get
            Return msConfigKey
        End Get
    End Property
End Class

End Namespace
