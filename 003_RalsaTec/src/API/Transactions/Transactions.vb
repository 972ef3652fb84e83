Imports RalsaTec.API.Transactions.Donations
Imports RalsaTec.API.Transactions.Profiles
Imports RalsaTec.API.DataObjects

Namespace API.Transactions
  ''' <summary>
  ''' Donation and profile operations. Per the docs, RecordDonation reports failure by throwing
  ''' RecordDonationException.
  ''' </summary>
  Public MustInherit Class Transactions

#Region " Public Methods "

    ''' <summary>
    ''' Records a donation transaction
    ''' </summary>
    ''' <param name="args">The arguments for recording the donation</param>
    ''' <exception cref="RecordDonationException">Thrown when the Donation could not be recorded</exception>
    Public MustOverride Function RecordDonation(ByVal args As PaymentArgs) As RecordDonationReply

    ''' <summary>
    ''' Creates a new record donation arguments object
    ''' </summary>
    Public MustOverride Function CreatePaymentArgs(ByVal LoadDefaults As Boolean) As PaymentArgs

    ''' <summary>
    ''' Record any updates to the profile of a user
    ''' </summary>
    ''' <param name="args">The arguments for recording the changes.</param>
    ''' <exception cref="RecordProfileUpdateException">Thrown when the update operation failed</exception>
    Public MustOverride Function RecordProfileUpdate( _
                                ByVal args As ProfileUpdateArgs) _
                                As ProfileUpdateReply

    ''' <summary>
    '''   Returns the profile of the specified constituent record
    ''' </summary>
    Public MustOverride Function GetProfileById(ByVal ConstituentRecordId As Integer) As Profile

    ''' <summary>
    ''' Inside this namespace, MerchantAccount means the Transactions data class, not the Utility
    ''' helper.
    ''' </summary>
    Public MustOverride ReadOnly Property MerchantAccounts() As MerchantAccount()

#End Region ' Public Methods

  End Class
End Namespace
