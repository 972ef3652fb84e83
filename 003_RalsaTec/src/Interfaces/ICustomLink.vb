' A link handler given a NetCommunity, page and context ids and a StudentID string;
' GetResponseOutput returns untyped output alongside a ContentType string.
Imports System.Web.UI
Imports RalsaTec.Interfaces

Namespace Interfaces

    Public Interface ICustomLink

        Property NetCommunity() As INetCommunity

        ReadOnly Property ContentType() As String

        Function GetResponseOutput() As Object

        Property PageID() As Integer
        Property ContextID() As Integer
        Property StudentID() As String

    End Interface
End Namespace
