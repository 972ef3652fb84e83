Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace LuminateOnlineREPlugin.PluginUpdateService

''' <summary>
''' SOAP client proxy for the update service: it gets its endpoint from application settings and
''' exposes GetLatestVersion both as a blocking call and as an event-based asynchronous call.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="BasicHttpBinding_UpdateServiceContract", [Namespace]:="http://tempuri.org/")>  _
Public Class UpdateService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Created on the first asynchronous call and reused by later ones, so every call routes its
    ''' completion through OnGetLatestVersionOperationCompleted.
    ''' </summary>
    Private GetLatestVersionOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Records whether UseDefaultCredentials was chosen by a caller; the Url setter only resets
    ''' credentials when this is False.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    Public Sub New()
        MyBase.New
        Me.Url = Global.My.MySettings.Default.LuminateOnlineREPlugin_PluginUpdateService_UpdateService
        ' MyBase.Url is still Nothing while the constructor assigns Url, so the shadowed setter
        ' only stores the value; a local endpoint then gets default credentials switched on
        ' automatically.
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            Me.UseDefaultCredentials = true
            Me.useDefaultCredentialsSetExplicitly = false
        Else
            ' A non-local endpoint counts as explicitly configured, so later Url changes never
            ' alter its credential setting.
            Me.useDefaultCredentialsSetExplicitly = true
        End If
    End Sub
    
    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set
            ' Example: moving from a local endpoint on port 8080 to a remote host, with
            ' credentials never set by a caller, turns default credentials off so they are not
            ' carried to the remote host; any other combination leaves them unchanged.
            If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                ' Writes the base property directly, so useDefaultCredentialsSetExplicitly stays
                ' False.
                MyBase.UseDefaultCredentials = false
            End If
            MyBase.Url = value
        End Set
    End Property
    
    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set
            MyBase.UseDefaultCredentials = value
            ' After any caller assignment, Url changes no longer reset credentials.
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    Public Event GetLatestVersionCompleted As GetLatestVersionCompletedEventHandler
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateServiceContract/GetLatestVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetLatestVersion(ByVal plugin As PluginName) As VersionInformation
        ' Invoke serializes plugin into a wrapped literal SOAP request and blocks for the reply;
        ' element 0 of the results holds the operation's return value.
        Dim results() As Object = Me.Invoke("GetLatestVersion", New Object() {plugin})
        Return CType(results(0),VersionInformation)
    End Function
    
    Public Overloads Sub GetLatestVersionAsync(ByVal plugin As PluginName)
        Me.GetLatestVersionAsync(plugin, Nothing)
    End Sub
    
    Public Overloads Sub GetLatestVersionAsync(ByVal plugin As PluginName, ByVal userState As Object)
        If (Me.GetLatestVersionOperationCompleted Is Nothing) Then
            Me.GetLatestVersionOperationCompleted = AddressOf Me.OnGetLatestVersionOperationCompleted
        End If
        ' Returns at once; the base class posts completion to the cached callback and passes
        ' userState back unchanged.
        Me.InvokeAsync("GetLatestVersion", New Object() {plugin}, Me.GetLatestVersionOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetLatestVersionOperationCompleted(ByVal arg As Object)
        ' GetLatestVersionCompletedEvent is the hidden backing field of the event, so nothing is
        ' raised when no handler is attached.
        If (Not (Me.GetLatestVersionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState are copied from the base completion
            ' arguments into the typed arguments.
            RaiseEvent GetLatestVersionCompleted(Me, New GetLatestVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        ' Cancels a pending asynchronous call started with the same userState; its completion then
        ' reports Cancelled.
        MyBase.CancelAsync(userState)
    End Sub
    
    ''' <summary>
    ''' Nothing or empty gives False, and any other text must parse as an absolute Uri or New Uri
    ''' throws. Example: a localhost URL on port 8080 gives True, while the same host on port 80
    ''' gives False because the port is below 1024.
    ''' </summary>
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

''' <summary>
''' Reply of GetLatestVersion, serialized as XML in the service namespace; every member is a string,
''' so callers parse version numbers themselves.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/"),  _
 Serializable()>  _
Public Class VersionInformation
    
    Private versionField As String
    
    Private urlField As String
    
    Private releaseNotesField As String
    
    ''' <summary>
    ''' Minimum version that VersionManager requires the web services to report before it installs
    ''' this update.
    ''' </summary>
    Private requiredWebServicesVersionField As String
    
    Public Property Version() As String
        Get
            Return Me.versionField
        End Get
        Set
            Me.versionField = value
        End Set
    End Property
    
    Public Property Url() As String
        Get
            Return Me.urlField
        End Get
        Set
            Me.urlField = value
        End Set
    End Property
    
    Public Property ReleaseNotes() As String
        Get
            Return Me.releaseNotesField
        End Get
        Set
            Me.releaseNotesField = value
        End Set
    End Property
    
    Public Property RequiredWebServicesVersion() As String
        Get
            Return Me.requiredWebServicesVersionField
        End Get
        Set
            Me.requiredWebServicesVersionField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetLatestVersionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    ''' <summary>
    ''' Friend, so only this assembly creates these arguments; results is kept for Result to read
    ''' later.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As VersionInformation
        Get
            ' Throws the stored error, or throws if the call was cancelled, before results(0) is
            ' read; in those cases the results may not hold a reply.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),VersionInformation)
        End Get
    End Property
End Class
End Namespace
