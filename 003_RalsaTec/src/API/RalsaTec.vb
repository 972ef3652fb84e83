Namespace API

    ''' <summary>
    ''' Share Eltelix NetCommunity Library
    ''' </summary>
    Public MustInherit Class NetCommunity
        ''' <summary>
        ''' Every service is reached through one of these abstract properties, so callers depend
        ''' only on this class and a concrete subclass supplies each one.
        ''' </summary>
        Public MustOverride ReadOnly Property Services() As Services.Services
        Public MustOverride ReadOnly Property CustomTransactions() As Transactions.CustomTransactions
        Public MustOverride ReadOnly Property Transactions() As Transactions.Transactions
        Public MustOverride ReadOnly Property Pages() As Pages.Pages
        Public MustOverride ReadOnly Property Users() As Users.Users
        Public MustOverride ReadOnly Property Utility() As Utility.Utility
        Public MustOverride ReadOnly Property Navigation() As Navigation.Navigation
        Public MustOverride ReadOnly Property Documents() As Documents.Documents
        Public MustOverride ReadOnly Property Parts() As Parts.Parts
        Public MustOverride ReadOnly Property Rss() As RSS.RSS
        Public MustOverride ReadOnly Property Images() As Images.Images
        Public MustOverride ReadOnly Property Settings() As Settings.Settings
        ''' <summary>
        ''' Hidden from IntelliSense but still public and callable; Emails.EmailJob carries the same
        ''' attribute.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public MustOverride ReadOnly Property Emails() As Emails.Emails
        Public MustOverride ReadOnly Property AppFxWebServiceProvider() As Eltelix.AppFx.WebAPI.AppFxWebServiceProvider

#Region "Build a MIVOTRA instance and return it.."

        ''' <summary>
        ''' Returns whatever is stored under the "bbncapi" key of the current request's Items, so
        ''' one instance is shared for the whole request. Returns Nothing if nothing is stored there
        ''' yet, fails the cast if another type was stored, and throws outside an HTTP request
        ''' because HttpContext.Current is then Nothing.
        ''' </summary>
        Public Shared Function Current() As NetCommunity
            'This is here so we only have to open the MIVOTRA connection once per page load..
            Return CType(System.Web.HttpContext.Current.Items("bbncapi"), NetCommunity)
        End Function

#End Region
    End Class

    ''' <summary>
    ''' Base for this library's API errors; BadValue and AdditionalInfo carry context beyond the
    ''' message.
    ''' </summary>
    Public Class APIException
        Inherits Exception

        ''' <summary>
        ''' When applicable, this holds the parameter value of the item that was invalid. For example, in the User Login function, 
        ''' if the login token is wrong, this property will hold set to that token.
        ''' </summary>
        Public BadValue As Object

        ''' <summary>
        ''' Starts as an empty string, but the four-argument constructor overwrites it, so passing
        ''' Nothing there leaves it Nothing.
        ''' </summary>
        Public AdditionalInfo As String = ""

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
            MyBase.New(message, innerException)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the APIException class .
        ''' </summary>
        ''' <param name="Message">The message that describes the error. </param>
        ''' <param name="AddtionalInfo">A detailed description of the error.</param>
        ''' <param name="BadData">The data that was invalid.</param>
        ''' <param name="innerException">[optional] The exception that is the cause of the current exception. If the innerException parameter is not a null reference, the current exception is raised in a catch block that handles the inner exception. </param>
        Public Sub New(ByVal Message As String, ByVal AddtionalInfo As String, ByVal BadData As Object, Optional ByVal innerException As System.Exception = Nothing)
            ' innerException defaults to Nothing, which the base Exception treats as no inner
            ' exception.
            MyBase.New(Message, innerException)
            With Me
                .AdditionalInfo = AddtionalInfo
                .BadValue = BadData
            End With
        End Sub

    End Class

    ''' <summary>
    ''' A separate type, so callers can catch backoffice outages apart from other API errors. It has
    ''' no constructor for AdditionalInfo or BadValue, so those keep their defaults unless set
    ''' later.
    ''' </summary>
    Public Class BackofficeUnavailableException
        Inherits APIException

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
