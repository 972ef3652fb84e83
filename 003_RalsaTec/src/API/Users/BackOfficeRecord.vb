' Abstract back-office record of a user: a numeric record id and a system Guid held as a string.
Namespace API.Users
  Public MustInherit Class BackOfficeRecord

#Region " Public Read-only Properties "

    Public MustOverride ReadOnly Property RecordID() As Integer


    Public MustOverride ReadOnly Property BackOfficeSystemGuid() As String


#End Region ' Public Read-only Properties

  End Class
End Namespace
