' Provides a default transaction type for the Luminate Online plugin. Most members answer with an
' empty string, 0, False or Nothing, and the rest return what the constructor stored: count, Guid,
' name, image file, processor Type and plugin. Most members are Overridable, and the protected
' fields hold state that derived types share. Two helpers serve the transaction grid.
' BuildTransactionDetailsBlock turns a transaction into a date line and a checkout line.
' HandleInvalidTransaction asks the user what to do with a transaction that failed to load: delete
' it, skip it or abort the whole load.
Imports System.Text
Imports System.Windows.Forms

Imports Eltelix.PIA.RE7

Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.Adapter.RE.LO.Data.Transaction

Imports RalsaTec.TransactionProcessing


<Serializable()>
<CLSCompliant(False)>
Public Class BuiltinTransactionType
    Inherits LuminatePluginBase.BuiltinTransactionTypeBase
    Implements ITransactionType

#Region " Class members "
    ''' <summary>
    ''' Backs both Count and the single-tab result of GetTabTransactionCount. It starts at the
    ''' constructor's count and changes only through the Count setter or a derived type.
    ''' </summary>
    Protected miCount As Integer = 0
    Protected linkedCount As Integer
    Protected matchedCount As Integer
    Protected unmatchedCount As Integer
    Protected msGuid As String
    Protected msName As String
    Protected msImageFile As String
    ''' <summary>
    ''' Never assigned in this class, so LastProcessedCount stays 0 unless a derived type writes it.
    ''' </summary>
    Protected miLastProcessedCount As Integer
    Protected mProcessor As Type
    Protected mPlugin As Plugin
    ''' <summary>
    ''' Set to False in the constructor and changed nowhere here, so SupportsMultiUser reports False
    ''' for this class.
    ''' </summary>
    Protected mbSupportsMultiUser As Boolean
    Protected mbSupportsBulkProcessing As Boolean
    Protected mbSupportsBatchProcessing As Boolean

    Public Const TRANSACTION_DETAILS_COLUMN_TEXT As String = "Date/Status"
    ''' <summary>
    ''' Default second line of BuildTransactionDetailsBlock. It is kept when the transaction is
    ''' Nothing or its CheckedOutUserID is 0 or less.
    ''' </summary>
    Public Const NOT_CHECKED_OUT_TEXT As String = "Not Checked Out"
#End Region

#Region "Session state"

    ''' <summary>
    ''' Base value is NotSpecified; derived types may override it.
    ''' </summary>
    Public Overridable ReadOnly Property TransactionType() As EBuiltinTransactionType
        Get
            Return EBuiltinTransactionType.NotSpecified
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsBulkProcessing As Boolean Implements ITransactionType.SupportsBulkProcessing
        Get
            Return mbSupportsBulkProcessing
        End Get
    End Property

    Public Overridable ReadOnly Property SupportsBatchProcessing As Boolean Implements ITransactionType.SupportsBatchProcessing
        Get
            Return mbSupportsBatchProcessing
        End Get
    End Property

    ''' <summary>
    ''' Title, Description and SearchTitle all return empty strings here, so a type that does not
    ''' override them gives the host no text.
    ''' </summary>
    Public Overridable ReadOnly Property Title() As String Implements RalsaTec.TransactionProcessing.ITransactionType.Title
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property Description() As String Implements RalsaTec.TransactionProcessing.ITransactionType.Description
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property SearchTitle() As String Implements RalsaTec.TransactionProcessing.ITransactionType.SearchTitle
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' No processor object by default; ProcessorType exposes the Type passed to the constructor
    ''' instead.
    ''' </summary>
    Public Overridable ReadOnly Property TransactionProcessor() As TransactionProcessor
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property PluginTransactionProcessorForm As Type
        Get
            ' Defaults to the gift processing control for every type, so a derived type that needs
            ' a different control must override this.
            Return GetType(LuminateOnlineREPluginUI.ctrl_TransactionProcessor_Gift)
        End Get
    End Property

    Public Overridable ReadOnly Property Plugin() As Plugin
        Get
            Return mPlugin
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Multi-user support is always off here. The bulk and batch flags stay False unless a subclass
    ''' sets them, and Count starts at the count given.
    ''' </summary>
    Public Sub New(ByVal count As Integer, ByVal Guid As String, ByVal Name As String, ByVal ImageFile As String, ByVal ProcessorType As Type, ByVal Plugin As Plugin)
        miCount = count
        msImageFile = ImageFile
        msGuid = Guid
        msName = Name
        mProcessor = ProcessorType
        mPlugin = Plugin
        mbSupportsMultiUser = False
    End Sub

#Region " ITransactionTypes "
    ''' <summary>
    ''' Setting Count also changes what GetTabTransactionCount returns for tabs up to All, since
    ''' both read miCount.
    ''' </summary>
    Public Property Count() As Integer Implements RalsaTec.TransactionProcessing.ITransactionType.Count
        Get
            Return miCount
        End Get
        Set(ByVal Value As Integer)
            miCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 without touching miCount, so Count keeps its last value when a derived type does
    ''' not override this.
    ''' </summary>
    Public Overridable Function GetTransactionCount() As Integer Implements RalsaTec.TransactionProcessing.ITransactionType.GetTransactionCount
        Return 0
    End Function

    ''' <summary>
    ''' Any tab whose enum value is above All gets 0, and every other value gets the whole stored
    ''' count.
    ''' </summary>
    Public Overridable Function GetTabTransactionCount(Optional ByVal transactionTab As EBuiltinTransactionTab = EBuiltinTransactionTab.NotSpecified) As Integer
        ' A type without the linked, matched and unmatched tabs shows all its transactions on one tab.
        Return If(transactionTab > EBuiltinTransactionTab.All, 0, miCount)
    End Function

    Public ReadOnly Property Guid() As String Implements RalsaTec.TransactionProcessing.ITransactionType.Guid
        Get
            Return msGuid
        End Get
    End Property

    Public ReadOnly Property ImageFile() As String Implements RalsaTec.TransactionProcessing.ITransactionType.ImageFile
        Get
            Return msImageFile
        End Get
    End Property

    Public ReadOnly Property LastProcessedCount() As Integer Implements RalsaTec.TransactionProcessing.ITransactionType.LastProcessedCount
        Get
            Return miLastProcessedCount
        End Get
    End Property

    ''' <summary>
    ''' Does nothing: the ids are ignored and LastProcessedCount is not updated.
    ''' </summary>
    Public Sub MarkTransactionsAsProcessed(ByVal ids() As Integer) Implements RalsaTec.TransactionProcessing.ITransactionType.MarkTransactionsAsProcessed

    End Sub

    Public ReadOnly Property Name() As String Implements RalsaTec.TransactionProcessing.ITransactionType.Name
        Get
            Return msName
        End Get
    End Property

    Public Overridable ReadOnly Property FormTitle As String Implements RalsaTec.TransactionProcessing.ITransactionType.FormTitle
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property ProcessorType() As Type Implements RalsaTec.TransactionProcessing.ITransactionType.ProcessorType
        Get
            Return mProcessor
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing rather than an empty array, so callers must cope with a missing result.
    ''' </summary>
    Public Overridable Function ProcessTransactions() As Integer() Implements RalsaTec.TransactionProcessing.ITransactionType.ProcessTransactions
        Return Nothing
    End Function

    ''' <summary>
    ''' Empty here, which matches SupportsBulkProcessing reporting False unless a derived type sets
    ''' the flag.
    ''' </summary>
    Public Overridable Sub ProcessBulkTransactions(ByVal oTransactions_CheckedOut As List(Of Transaction), oTransactions_NotCheckedOutCount As Integer,
                                          Optional ByVal BatchNumber As String = Nothing, Optional ByVal bLoadDefaults As Boolean = False)

    End Sub

    ''' <summary>
    ''' Not Overridable; Transactions is always Nothing for this class.
    ''' </summary>
    Public ReadOnly Property Transactions() As RalsaTec.TransactionProcessing.ITransactionToProcess() Implements RalsaTec.TransactionProcessing.ITransactionType.Transactions
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' HasOptions is False and ShowOptions returns False, so this type never offers an options
    ''' dialog.
    ''' </summary>
    Public ReadOnly Property HasOptions() As Boolean Implements RalsaTec.TransactionProcessing.ITransactionType.HasOptions
        Get
            Return False
        End Get
    End Property

    Public Function ShowOptions() As Boolean Implements RalsaTec.TransactionProcessing.ITransactionType.ShowOptions
        Return False
    End Function

    Public ReadOnly Property SupportsMultiUser() As Boolean Implements ITransactionType.SupportsMultiUser
        Get
            Return mbSupportsMultiUser
        End Get
    End Property

    ''' <summary>
    ''' Reports False without deleting anything.
    ''' </summary>
    Public Overridable Function DeleteTransactions(transactionIds() As Integer) As Boolean Implements ITransactionType.DeleteTransactions
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing and ignores all its parameters, including the progress bar and filters.
    ''' </summary>
    Public Overridable Function GetTransactionDataSource(ByVal Plugin As LuminateOnlineREPluginUI.Plugin, _
                                                         ByVal sTransactionType As String, _
                                                         ByVal ProgressBar As System.Windows.Forms.ProgressBar,
                                                         Optional ByVal filters As FilterParameters = Nothing) As TransactionDataSet
        Return Nothing
    End Function

    Public Overridable ReadOnly Property UnProcessedDorrivoTransactionType As Type
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property DorrivoTransactionType As Type
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' No check is made here, so nothing is raised for any transaction ID.
    ''' </summary>
    Public Overridable Sub VerifyTransactionCanBeDeleted(transactionID As Integer)

    End Sub
#End Region

#Region " Private methods "
    ''' <summary>
    ''' Builds "Date: &lt;date&gt;" on one line and the checkout text on the next. A gift-type
    ''' transaction with RecordID 0 and a non-blank LuminateID returns only "Pending" instead. For
    ''' Nothing the result is "Date: Not Found", a line break, then "Not Checked Out".
    ''' </summary>
    Friend Shared Function BuildTransactionDetailsBlock(ByVal oPlugin As Plugin, ByVal oNetCommunityTransaction As Transaction) As String
        Dim oTransactionDetailSB As New StringBuilder
        ' Kept when the transaction is Nothing, its built-in type is neither gift nor constituent,
        ' its TransactionType matches none of the three GUIDs, or a constituent date equals
        ' DateTime.MinValue.
        Dim sDate As String = "Not Found"
        Dim sCheckedOutMessage As String = NOT_CHECKED_OUT_TEXT

        If oNetCommunityTransaction IsNot Nothing Then
            With oNetCommunityTransaction

                ' Tested before the plain gift-type branch, so such transactions return "Pending"
                ' early with no date or checkout line.
                If TypeOf (.BuiltInTransactionType) Is GiftsAndRegistrationsTransactionType AndAlso .RecordID = 0 AndAlso Not String.IsNullOrWhiteSpace(.LuminateID) Then
                    Return "Pending"
                ElseIf TypeOf (.BuiltInTransactionType) Is GiftsAndRegistrationsTransactionType Then

                    ' The TransactionType GUID decides which typed object
                    ' GetDorrivoTransactionObject returns: gift, TeamRaiser registration or
                    ' calendar-event registration. The comparison ignores case.
                    If String.Equals(.TransactionType, "9DC7AD6E-BDAD-4704-A719-4610D665B33A", StringComparison.OrdinalIgnoreCase) Then
                        ' .Date drops the time of day before the value is turned into sDate.
                        sDate = FormatGiftDate(.GetDorrivoTransactionObject(Of GiftTransaction).Origin.TransactionDate).Date
                    ElseIf String.Equals(.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then
                        sDate = FormatGiftDate(.GetDorrivoTransactionObject(Of TeamRaiserRegistrationTransaction).Origin.TransactionDate).Date
                    ElseIf String.Equals(.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
                        sDate = FormatGiftDate(.GetDorrivoTransactionObject(Of LOCalendarEventRegistrationTransaction).Origin.TransactionDate).Date

                    End If

                ElseIf TypeOf (.BuiltInTransactionType) Is ConstituentTransactionType Then
                    Dim dtDate As DateTime = FormatGiftDate(.GetDorrivoTransactionObject(Of ConstituentTransaction).Origin.TransactionDate)
                    ' MinValue counts as no date and leaves "Not Found" in place.
                    If dtDate <> System.DateTime.MinValue Then
                        sDate = dtDate.ToShortDateString
                    End If
                End If

                ' A user ID of 0 or less means not checked out. Otherwise the user name is looked
                ' up through oPlugin, so oPlugin must be set only in that case.
                If .CheckedOutUserID > 0 Then
                    sCheckedOutMessage = "Checked out by: " & oPlugin.CommonCode.Users_GetUserName(.CheckedOutUserID) & vbCrLf _
                    & "Checked out on: " & .CheckedOutDate

                End If
            End With
        End If

        ' AppendLine puts a line break between the date and the checkout text. The checkout text
        ' holds its own vbCrLf, so a checked-out transaction gives three lines.
        oTransactionDetailSB.AppendLine("Date: " + sDate)
        oTransactionDetailSB.Append(sCheckedOutMessage)

        Return oTransactionDetailSB.ToString

    End Function

    ''' <summary>
    ''' The transaction, the exception and Plugin must all be non-null, since each is dereferenced.
    ''' Yes deletes the transaction, No leaves it and lets loading continue, and Cancel throws an
    ''' ApplicationException that ends the caller's load.
    ''' </summary>
    Protected Sub HandleInvalidTransaction(oNetCommunityTransaction As Transaction, ex As Exception)

        Dim sMsgBoxMessage As String = "There was an error loading a transaction into the grid ("

        ' Select Case True runs the first case whose comparison is True. The gift GUID shows the
        ' Luminate gift ID, the second GUID shows the Luminate constituent ID, and any other type
        ' shows TransactionIdentifier.
        Select Case True
            Case String.Equals("9DC7AD6E-BDAD-4704-A719-4610D665B33A", oNetCommunityTransaction.TransactionType, StringComparison.OrdinalIgnoreCase)
                sMsgBoxMessage += "Luminate Gift ID: " + oNetCommunityTransaction.LuminateGiftID
            Case String.Equals("DCEAFCC7-0290-488e-A194-953DE66D6AAB", oNetCommunityTransaction.TransactionType, StringComparison.OrdinalIgnoreCase)
                sMsgBoxMessage += "Luminate Constituent ID: " + oNetCommunityTransaction.LuminateID
            Case Else
                sMsgBoxMessage += "Transaction ID: " + oNetCommunityTransaction.TransactionIdentifier
        End Select

        sMsgBoxMessage += "). View the donor or gift record to troubleshoot the error. After it is resolved, contact your Administrator to requeue the transaction." + vbCrLf +
                vbCrLf +
                "The error reported is: " + vbCrLf +
                ex.Message + vbCrLf +
                vbCrLf +
                "Would you like to delete this transaction?"

        Select Case MsgBox(sMsgBoxMessage, MsgBoxStyle.YesNoCancel, Plugin.SessionContext.MsgBoxCaption)
            Case MsgBoxResult.Yes
                oNetCommunityTransaction.Delete(False)
            Case MsgBoxResult.Cancel
                Throw New ApplicationException("Loading transactions has been canceled.")
        End Select
    End Sub

#End Region

End Class
