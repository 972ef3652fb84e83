' Input to RecordProfileUpdate: the profile data plus a part name and part id.
Namespace API.Transactions.Profiles
  Public Class ProfileUpdateArgs
    Public PartName As String
    Public PartId As Integer
    Public Data As DataObjects.Profile
  End Class
End Namespace
