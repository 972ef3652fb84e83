' Validation error codes numbered 0 to 35 without gaps, covering card data, holder and address
' fields, merchant account and gateway setup, tokens and IP addresses. GeneralValidationError is
' 0, so an unset value reads as a general error, not as no error.
Imports System

Namespace Interfaces.Services
Public Enum ECreditCardErrorCode
    GeneralValidationError = 0
    InvalidCardNumber = 1
    BlockedCardNumber = 2
    BlacklistedCardHolder = 3
    InvalidExpirationDate = 4
    InvalidAmount = 5
    MissingTransactionGuid = 6
    CardSecurityCodeIsRequired = 7
    InvalidOrigID = 8
    UnsupportedOperation = 9
    MissingIssueNumber = 10
    InvalidIssueNumber = 11
    InvalidValidFromDate = 12
    InvalidCardHolder = 13
    InvalidFirstName = 14
    InvalidLastName = 15
    InvalidStreetAddress = 16
    InvalidCity = 17
    InvalidState = 18
    InvalidPostCode = 19
    InvalidCountry = 20
    InvalidComment = 21
    InvalidAdditionalFieldValue = 22
    NoCardNumberOrToken = 23
    CardNumberAndTokenSpecified = 24
    CardTypeNotSupported = 25
    InvalidMerchantAccount = 26
    MerchantAccountInactive = 27
    GatewayNotFound = 28
    CannotCreateGatewayProcessor = 29
    InvalidCardToken = 30
    InvalidCardType = 31
    InactiveCardType = 32
    UnknownCardType = 33
    BlacklistedIPAddress = 34
    InvalidIPAddress = 35
End Enum
End Namespace
