' Abstract entry point that groups the helper classes. Each read-only property hands out one
' helper: attributes, code tables, time zones, version, credit cards or merchant accounts. A
' string localization method sits alongside them.
Namespace API.Utility
  Public MustInherit Class Utility

#Region " Public Read-only Properties "

    Public MustOverride ReadOnly Property Attributes() As AttributeUtility
    Public MustOverride ReadOnly Property CodeTables() As CodeTables
    Public MustOverride ReadOnly Property TimeZones() As TimeZoneUtility
    Public MustOverride ReadOnly Property Version() As Version
    Public MustOverride ReadOnly Property CreditCard() As CreditCard
    Public MustOverride ReadOnly Property MerchantAccount() As MerchantAccount

#End Region ' Public Read-only Properties

#Region " Public Methods "

    Public MustOverride Function LocalizeString(ByVal str As String) As String

#End Region ' Public Methods

  End Class
End Namespace
