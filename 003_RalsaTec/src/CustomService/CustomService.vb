' Defines the SOAP header and the two message types that XmlSerializer reads and writes in the
' custom-service XML namespace. ServiceAuthorizationHeader travels with a SOAP call and carries
' the service user name, password and a version number, and it keeps any extra XML attributes
' found on the header element. CustomMethodArgs and CustomMethodResponse wrap a call to a method
' identified by MethodGuid. Each holds an untyped payload plus the type and assembly name that
' describe it, which are the same two inputs GetCustomType takes to resolve a type.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CustomService
''' <summary>
''' Derives from SoapHeader so ASP.NET web services can bind it to a header member.
''' IsNullable:=false means the root element is never written as an xsi:nil element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3074"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService", IsNullable:=false)>  _
Public Class ServiceAuthorizationHeader
    Inherits System.Web.Services.Protocols.SoapHeader
    
    Private serviceUserNameField As String
    
    Private servicePasswordField As String
    
    ''' <summary>
    ''' The field starts at 0 to match DefaultValueAttribute(0) on Version, so XmlSerializer omits
    ''' the Version element whenever it is still 0.
    ''' </summary>
    Private versionField As Integer = 0
    
    ''' <summary>
    ''' XmlAnyAttribute gathers attributes on the header element that map to no property. They are
    ''' written back out when the header is serialized.
    ''' </summary>
    Private anyAttrField() As System.Xml.XmlAttribute
    
    Public Property ServiceUserName() As String
        Get
            Return Me.serviceUserNameField
        End Get
        Set
            Me.serviceUserNameField = value
        End Set
    End Property
    
    Public Property ServicePassword() As String
        Get
            Return Me.servicePasswordField
        End Get
        Set
            Me.servicePasswordField = value
        End Set
    End Property
    
    <System.ComponentModel.DefaultValueAttribute(0)>  _
    Public Property Version() As Integer
        Get
            Return Me.versionField
        End Get
        Set
            Me.versionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
    Public Property AnyAttr() As System.Xml.XmlAttribute()
        Get
            Return Me.anyAttrField
        End Get
        Set
            Me.anyAttrField = value
        End Set
    End Property
End Class

''' <summary>
''' ErrorInfo and Response are typed as Object, so the serializer records each value's runtime type
''' with xsi:type and can only handle types it knows about.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3074"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService")>  _
Public Class CustomMethodResponse
    
    ''' <summary>
    ''' Left as Nothing when there is no error, and XmlSerializer then leaves the element out.
    ''' </summary>
    Private errorInfoField As Object
    
    Private responseField As Object
    
    Private methodGuidField As String
    
    ''' <summary>
    ''' Together with ResponseTypeName, this names the runtime type of Response so the receiver can
    ''' resolve it.
    ''' </summary>
    Private responseAssemblyNameField As String
    
    Private responseTypeNameField As String
    
    Public Property ErrorInfo() As Object
        Get
            Return Me.errorInfoField
        End Get
        Set
            Me.errorInfoField = value
        End Set
    End Property
    
    Public Property Response() As Object
        Get
            Return Me.responseField
        End Get
        Set
            Me.responseField = value
        End Set
    End Property
    
    Public Property MethodGuid() As String
        Get
            Return Me.methodGuidField
        End Get
        Set
            Me.methodGuidField = value
        End Set
    End Property
    
    Public Property ResponseAssemblyName() As String
        Get
            Return Me.responseAssemblyNameField
        End Get
        Set
            Me.responseAssemblyNameField = value
        End Set
    End Property
    
    Public Property ResponseTypeName() As String
        Get
            Return Me.responseTypeNameField
        End Get
        Set
            Me.responseTypeNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Request counterpart of CustomMethodResponse, and MethodGuid links the two for one call.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3074"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService")>  _
Public Class CustomMethodArgs
    
    Private methodArgsField As Object
    
    Private methodGuidField As String
    
    ''' <summary>
    ''' The type name and assembly name describe MethodArgs the same way ResponseTypeName and
    ''' ResponseAssemblyName describe a response.
    ''' </summary>
    Private methodArgsTypeNameField As String
    
    Private methodArgsAssemblyNameField As String
    
    Public Property MethodArgs() As Object
        Get
            Return Me.methodArgsField
        End Get
        Set
            Me.methodArgsField = value
        End Set
    End Property
    
    Public Property MethodGuid() As String
        Get
            Return Me.methodGuidField
        End Get
        Set
            Me.methodGuidField = value
        End Set
    End Property
    
    Public Property MethodArgsTypeName() As String
        Get
            Return Me.methodArgsTypeNameField
        End Get
        Set
            Me.methodArgsTypeNameField = value
        End Set
    End Property
    
    Public Property MethodArgsAssemblyName() As String
        Get
            Return Me.methodArgsAssemblyNameField
        End Get
        Set
            Me.methodArgsAssemblyNameField = value
        End Set
    End Property
End Class

End Namespace
