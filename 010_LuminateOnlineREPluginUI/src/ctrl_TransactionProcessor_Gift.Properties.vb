' Property accessors for a Windows Forms user control that processes plugin transactions singly or
' in batches. Constituent and organization-relationship IDs live in the moConstituent record,
' while organization and pledge IDs live in private fields. Each ID setter stores the value and
' then copies it into the gift helper, but only once that helper exists and reports itself
' initialized. The gift helper and the event-registration helper are created lazily from Plugin
' and Transaction, so those two must be assigned before either helper is first read.
Partial Public Class ctrl_TransactionProcessor_Gift
    Inherits System.Windows.Forms.UserControl
    Implements IPluginTransactionProcessor
    Implements IPluginBatchTransactionProcessor
    Implements ISupportsResolveAndContinue

#Region " Component Designer generated code "
#End Region

#Region "Variables"
#End Region

    ''' <summary>
    ''' Lazily creates an empty PhoneTypeInformation. If Nothing is assigned through the setter, the
    ''' next read builds a fresh instance instead of returning Nothing.
    ''' </summary>
    Private Property PhoneTypeInformation() As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneTypeInformation
        Get
            If moPhoneTypeInformation Is Nothing Then
                moPhoneTypeInformation = New Eltelix.WebServices.Adapter.RE.LO.Data.PhoneTypeInformation
            End If
            Return moPhoneTypeInformation
        End Get
        Set(value As Eltelix.WebServices.Adapter.RE.LO.Data.PhoneTypeInformation)
            moPhoneTypeInformation = value
        End Set
    End Property

#Region "Public Properties"
    Public Property ConstituentID() As Integer
        Get
            ' Val parses the leading numeric part of the stored text, so an empty or non-numeric
            ' field yields 0 and "42abc" yields 42. CInt then rounds any fraction.
            Return CInt(Val(moConstituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, 0, Nothing, "")))
        End Get
        Set(ByVal value As Integer)
            moConstituent.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, CStr(value), "", Nothing)
            ' Uses the backing-field check rather than the GiftHelper getter, so setting an ID
            ' never triggers helper creation. A helper initialized later will not receive this
            ' value from here.
            If Me.GiftHelperIsInitialized Then
                Me.GiftHelper.ConstituentID = value
            End If
        End Set
    End Property

    Public Property OrganizationID() As Integer
        Get
            Return miREOrganizationID
        End Get
        Set(ByVal value As Integer)
            miREOrganizationID = value
            If Me.GiftHelperIsInitialized Then
                Me.GiftHelper.OrganizationID = value
            End If
        End Set
    End Property

    Public Property PledgeID() As Integer
        Get
            Return miREPledgeID
        End Get
        Set(ByVal value As Integer)
            miREPledgeID = value
            If Me.GiftHelperIsInitialized Then
                Me.GiftHelper.PledgeID = value
            End If
        End Set
    End Property

    Public Property OrganizationRelationshipID() As Integer
        Get
            ' Parsed the same way as ConstituentID, so a missing relationship reads as 0.
            Return CInt(Val(moConstituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationRelationID, 0, Nothing, "")))
        End Get
        Set(ByVal value As Integer)
            moConstituent.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationRelationID, CStr(value), "", Nothing)
            If Me.GiftHelperIsInitialized Then
                Me.GiftHelper.OrganizationRelationshipID = value
            End If
        End Set
    End Property

    Public Property GiftHelper() As GiftAndRegInformationHelper
        Get
            ' Created only when moGiftInformation is present; otherwise this getter returns
            ' Nothing, and callers must allow for that.
            If moGiftHelper Is Nothing Then
                If moGiftInformation IsNot Nothing Then
                    moGiftHelper = New GiftAndRegInformationHelper(Me.Plugin, Me.Transaction)
                End If
            End If
            Return moGiftHelper
        End Get
        Set(ByVal value As GiftAndRegInformationHelper)
            moGiftHelper = value
        End Set
    End Property

    Public Property TREventRegistrationHelper() As EventRegistrationHelper
        Get
            ' A helper is built only when the transaction type matches one of three fixed
            ' identifiers, compared case-insensitively. Any other type leaves the result Nothing.
            ' When no helper exists yet, Transaction must be set, or reading its TransactionType
            ' throws.
            If moRegistrationHelper Is Nothing AndAlso String.Equals(Me.Transaction.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then
                moRegistrationHelper = New EventRegistrationHelper(Me.Plugin, Me.Transaction)
            ElseIf moRegistrationHelper Is Nothing AndAlso String.Equals(Me.Transaction.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
                moRegistrationHelper = New EventRegistrationHelper(Me.Plugin, Me.Transaction)
            ElseIf moRegistrationHelper Is Nothing AndAlso String.Equals(Me.Transaction.TransactionType, "9DC7AD6E-BDAD-4704-A719-4610D665B33A", StringComparison.OrdinalIgnoreCase) Then
                moRegistrationHelper = New EventRegistrationHelper(Me.Plugin, Me.Transaction)
            End If
            Return moRegistrationHelper
        End Get
        Set(ByVal value As EventRegistrationHelper)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Requires both that the helper exists and that the helper's own IsInitialized flag is set.
    ''' Reading the field directly avoids the lazy construction in GiftHelper.
    ''' </summary>
    Private ReadOnly Property GiftHelperIsInitialized As Boolean
        Get
            Return (moGiftHelper IsNot Nothing) AndAlso (moGiftHelper.IsInitialized)
        End Get
    End Property

#Region "Interface Properties"
    ''' <summary>
    ''' Auto-implemented. Plugin and Transaction are passed straight into the helper constructors
    ''' above.
    ''' </summary>
    Public Property Plugin() As Plugin Implements IPluginTransactionProcessor.Plugin
    Public Property TransactionIsReadonly() As Boolean Implements IPluginTransactionProcessor.TransactionIsReadonly
    Public Property Transaction() As Transaction Implements IPluginTransactionProcessor.Transaction

    Public Property TransactionType() As BuiltinTransactionType Implements IPluginTransactionProcessor.TransactionType

    Public Property MarkTransactionAsProcessed() As Boolean Implements IPluginTransactionProcessor.MarkTransactionAsProcessed

    Public Property DeleteTransaction() As Boolean Implements IPluginTransactionProcessor.DeleteTransaction

    ''' <summary>
    ''' A plain auto-implemented flag that is not part of any implemented interface.
    ''' </summary>
    Public Property IsBulkProcessing() As Boolean
#End Region

End Class
