' Declares the email entry point and an exception for failed sends. The entry point is an abstract
' read-only EmailJob property that is hidden from editor member lists. The exception also carries
' the related template and email IDs.
Imports RalsaTec.API.Emails
Imports RalsaTec.API.Merge
Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace API.Emails

    Public MustInherit Class Emails
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public MustOverride ReadOnly Property EmailJob() As API.Emails.EmailJob
    End Class

End Namespace

Namespace API

    Public Class EmailSendingException
        Inherits Exception

        ''' <summary>
        ''' No constructor sets these IDs, so the code that throws the exception assigns them after
        ''' construction.
        ''' </summary>
        Public EmailTemplateId As Integer
        Public EmailId As Integer

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
#End Region

    End Class

End Namespace
