' Empty reply type returned by RecordProfileUpdate; it holds no data.
Namespace API.Transactions.Profiles
  Public Class ProfileUpdateReply
  End Class
End Namespace
