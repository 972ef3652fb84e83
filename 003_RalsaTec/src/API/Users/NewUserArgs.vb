' Collects the inputs RecordNewUser takes to create an account: personal and contact details,
' login credentials, admin-menu settings, attribute values, default roles and welcome email
' options.
Imports RalsaTec.API.DataObjects
Imports RalsaTec.API.Utility

Namespace API.Users
  Public Class NewUserArgs
    'Properties for main module
    Public Title As String
    Public LastName As String
    Public FirstName As String
    Public MiddleName As String
    Public MaidenName As String
    ''' <summary>
    ''' Created along with the object, so callers can set address fields without first constructing
    ''' an Address.
    ''' </summary>
    Public Address As New Address
    Public EmailAddress As String
    Public Phone As String
    Public UserName As String
    Public ScreenName As String
    Public Password As String
    Public ConfirmPassword As String
    Public ReminderPhrase As String
    'Properties for admin menu 
    Public TimeZoneId As Integer 'Defaults to 0 which is site default
    Public BackOfficeRecordId As Integer
    Public ConstituentCodeID As Integer = 0 'Available in Admin menu
    'Properties for Admin Menu
    Public BirthDate As String
    Public ConstituentId As String
    Public ClassOf As String

    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so callers can Add attribute values directly.
    ''' </summary>
    Public ConstituentAttributes As New List(Of DataObjects.AttributeValue)

    Public CreateRememberMeCookie As Boolean

    Public PartName As String
    Public PartId As Integer


    ''' <summary>
    ''' Also starts empty, so adding role ids needs no list construction by the caller.
    ''' </summary>
    Public DefaultRoles As New List(Of Integer)
    Public WelcomeEmailTemplateId As Integer
    Public CustomMergeData As RalsaTec.API.Merge.MergeData

    Public Page As System.Web.UI.Page
    Public SkipSignupTransaction As Boolean

  End Class
End Namespace
