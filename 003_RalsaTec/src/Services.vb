''' <summary>
''' Abstract services root implementing IServices. Both properties are marked obsolete, and their
''' messages name RecordDonation and the API.Facebook methods as the replacements.
''' </summary>
Public MustInherit Class Services
  Implements Interfaces.Services.IServices

  <Obsolete("Suggested alternative is to use the API.Transactions.RecordDonation method (If desired, you can use the SkipCreateGiftTransaction argument to process a credit card but not create a donation transaction)")> _
  Public MustOverride ReadOnly Property CreditCard() As Interfaces.Services.ICreditCardService Implements Interfaces.Services.IServices.CreditCard

  ''' <summary>
  ''' Has no Implements clause, so it is reachable only through this class and not through
  ''' IServices.
  ''' </summary>
  <Obsolete("Suggested alternative is to use the API.Facebook methods.")> _
  Public MustOverride ReadOnly Property FaceBookServiceProvider(Optional ByVal ApplicationKey As String = Nothing, Optional ByVal ApplicationSecret As String = Nothing) As Interfaces.Services.IFaceBookServiceProvider

End Class
