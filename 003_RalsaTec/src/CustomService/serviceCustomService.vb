' Types for a SOAP web service: completion arguments for an asynchronous CustomMethod call, three
' error-code enums and three SOAP headers that share one XML namespace. When a call finishes, the
' CustomMethodCompletedEventHandler delegate receives a CustomMethodCompletedEventArgs whose
' Result casts the first returned object to CustomMethodResponse. ConnectionInfoHeader carries two
' database numbers and ResponseTraceHeader carries timing and size figures. ResponseErrorHeader
' carries a ResponseErrorCodes status with EBBErrorCodes, COM and MessageExceptionCode details.
' The enums set no explicit values, so their numbers follow declaration order from 0, while
' XmlSerializer writes members by name, so renaming one changes the XML.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CustomService

    ''' <summary>
    ''' Handler signature for the completion event; sender is the raising object and e holds the
    ''' outcome of the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")> _
    Public Delegate Sub CustomMethodCompletedEventHandler(ByVal sender As Object, ByVal e As CustomMethodCompletedEventArgs)

    ''' <summary>
    ''' Completion arguments for one asynchronous call: the base class keeps the error, the cancel
    ''' flag and the user state, and this class adds the raw results array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CustomMethodCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Raw objects returned by the call; Result reads only index 0.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly can build these arguments; exception and cancelled
        ''' go to the base class, which Result consults before it touches results.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the caller's array reference, so a later change to that array is seen by
            ' Result.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As CustomMethodResponse
            Get
                ' Throws if the call was cancelled or failed, so reading Result after an error
                ' raises an exception instead of returning Nothing; check Error and Cancelled
                ' first to avoid that.
                Me.RaiseExceptionIfNecessary
                ' Expects results to hold at least one element; CType throws if element 0 is not a
                ' CustomMethodResponse, and a Nothing element comes back as Nothing.
                Return CType(Me.results(0),CustomMethodResponse)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3074")>  _
    Public Enum EBBErrorCodes

        '''<remarks/>
        bbErr_NOERROR

        '''<remarks/>
        bbErr_GENERIC_OBJECTERROR

        '''<remarks/>
        bbErr_MISCELLANEOUS_ERROR

        '''<remarks/>
        bbErr_OBJECT_NOT_INITIALIZED

        '''<remarks/>
        bbErr_METAOBJECTERROR

        '''<remarks/>
        bbErr_DATAOBJECTERROR

        '''<remarks/>
        bbErr_REQUIREDFIELDMISSING

        '''<remarks/>
        bbErr_INVALIDFIELDFORMAT

        '''<remarks/>
        bbErr_DATA_TOO_LONG_FOR_FIELD

        '''<remarks/>
        bbErr_FIELD_CANNOT_BE_ZERO

        '''<remarks/>
        bbErr_OBJECT_SPECIFIC_ERROR

        '''<remarks/>
        bbErr_FIELD_IS_READ_ONLY_ON_EXISTING

        '''<remarks/>
        bbErr_OBJECT_NOT_FOUND

        '''<remarks/>
        bbErr_INVALID_CODETABLEENTRY

        '''<remarks/>
        bbErr_INVALID_ROWARRAY

        '''<remarks/>
        bbErr_METHODNOTSUPPORTED

        '''<remarks/>
        bbErr_ATTRIBUTE_NOT_UNIQUE

        '''<remarks/>
        bbErr_REQUIRED_ATTRIBUTE_MISSING

        '''<remarks/>
        bbErr_DATABASE_ERROR

        '''<remarks/>
        bbErr_FIELD_IS_READ_ONLY

        '''<remarks/>
        bbErr_FIELD_GREATER_THAN_MAX_VALUE

        '''<remarks/>
        bbErr_FIELD_LESS_THAN_MIN_VALUE

        '''<remarks/>
        bbErr_INVALID_USER_NAME

        '''<remarks/>
        bbErr_PRODUCT_NOT_INSTALLED

        '''<remarks/>
        bbErr_AUTO_ADD_FAILED

        '''<remarks/>
        bbErr_INSUFFICIENT_RIGHTS

        '''<remarks/>
        bbErr_OBJECT_IS_READ_ONLY

        '''<remarks/>
        bbErr_OBJECT_IS_LOCKED

        '''<remarks/>
        bbErr_OPERATION_CANCELLED

        '''<remarks/>
        bbErr_FIELD_IS_PARTIALLY_MASKED
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3074")>  _
    Public Enum ResponseErrorCodes

        '''<remarks/>
        err_ServiceAuthorationDenied

        '''<remarks/>
        err_InvalidConnectionDBNumber

        '''<remarks/>
        err_RequestProcessingError

        '''<remarks/>
        err_RE7_DataObject_Error

        '''<remarks/>
        err_COM_Exception

        '''<remarks/>
        err_MessageExceptionCode

        '''<remarks/>
        err_EE7_DataObject_Error
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3074")>  _
    Public Enum MessageExceptionCode

        '''<remarks/>
        None

        '''<remarks/>
        PagedIDSetNotFound

        '''<remarks/>
        StartingIndexTooHigh
    End Enum

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService", IsNullable:=false),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3074"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ResponseTraceHeader
        Inherits System.Web.Services.Protocols.SoapHeader

        ''' <summary>
        ''' Backing fields for the trace figures; all are value types, so an element absent from the
        ''' XML leaves its field at 0 rather than Nothing.
        ''' </summary>
        Private handlerTimeField As Single

        Private dataSizeField As Integer

        ''' <summary>
        ''' RequestReceived and RequestDeparted are Single values, not DateTime, so any time reading
        ''' travels as a plain number.
        ''' </summary>
        Private requestReceivedField As Single

        Private requestDepartedField As Single

        ''' <summary>
        ''' ArgSize and DataSize are Int32, which limits each to 2,147,483,647.
        ''' </summary>
        Private argSizeField As Integer

        ''' <summary>
        ''' Catch-all for header attributes that map to no property; XmlAnyAttribute makes the
        ''' serializer store them here, so unknown attributes survive a read and are written back
        ''' out.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute

        '''<remarks/>
        Public Property HandlerTime() As Single
            Get
                Return Me.handlerTimeField
            End Get
            Set
                ' Setters store the value unchanged with no range check, so negative figures pass
                ' through.
                Me.handlerTimeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DataSize() As Integer
            Get
                Return Me.dataSizeField
            End Get
            Set
                Me.dataSizeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property RequestReceived() As Single
            Get
                Return Me.requestReceivedField
            End Get
            Set
                Me.requestReceivedField = value
            End Set
        End Property

        '''<remarks/>
        Public Property RequestDeparted() As Single
            Get
                Return Me.requestDepartedField
            End Get
            Set
                Me.requestDepartedField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ArgSize() As Integer
            Get
                Return Me.argSizeField
            End Get
            Set
                Me.argSizeField = value
            End Set
        End Property

        '''<remarks/>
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

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService", IsNullable:=false),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3074"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ConnectionInfoHeader
        Inherits System.Web.Services.Protocols.SoapHeader

        ''' <summary>
        ''' Two database numbers for the connection; both stay 0 unless they are set on the
        ''' instance.
        ''' </summary>
        Private dBNumberToUseField As Integer

        Private eEDBNumberToUseField As Integer

        ''' <summary>
        ''' Extra attributes are kept by XmlAnyAttribute, as in the other headers.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute

        '''<remarks/>
        Public Property DBNumberToUse() As Integer
            Get
                Return Me.dBNumberToUseField
            End Get
            Set
                Me.dBNumberToUseField = value
            End Set
        End Property

        '''<remarks/>
        Public Property EEDBNumberToUse() As Integer
            Get
                Return Me.eEDBNumberToUseField
            End Get
            Set
                Me.eEDBNumberToUseField = value
            End Set
        End Property

        '''<remarks/>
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

    '''<remarks/>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService", IsNullable:=false),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="Eltelix.WebService.MIVOTRA.CustomService"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3074"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ResponseErrorHeader
        Inherits System.Web.Services.Protocols.SoapHeader

        ''' <summary>
        ''' ResponseErrorCodes has no explicit values, so an unset StatusCode reads as
        ''' err_ServiceAuthorationDenied, the first member with value 0.
        ''' </summary>
        Private statusCodeField As ResponseErrorCodes

        ''' <summary>
        ''' Free-text description and exception details; both are Nothing until set.
        ''' </summary>
        Private errorTextField As String

        Private exceptionDetailsField As String

        ''' <summary>
        ''' Numeric COM error code, 0 when not set.
        ''' </summary>
        Private cOMErrorCodeField As Integer

        ''' <summary>
        ''' Defaults to bbErr_NOERROR, member 0; by position, bbErr_DATABASE_ERROR is 18, for
        ''' example.
        ''' </summary>
        Private dataObjectErrorCodeField As EBBErrorCodes

        ''' <summary>
        ''' Defaults to None, member 0; PagedIDSetNotFound is 1 and StartingIndexTooHigh is 2.
        ''' </summary>
        Private messageExceptionCodeField As MessageExceptionCode

        ''' <summary>
        ''' Extra attributes are preserved through XmlAnyAttribute.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute

        '''<remarks/>
        Public Property StatusCode() As ResponseErrorCodes
            Get
                ' The accessors only forward to the fields; the header does not check how
                ' StatusCode, DataObjectErrorCode and MessageExceptionCode relate to each other.
                Return Me.statusCodeField
            End Get
            Set
                Me.statusCodeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ErrorText() As String
            Get
                Return Me.errorTextField
            End Get
            Set
                Me.errorTextField = value
            End Set
        End Property

        '''<remarks/>
        Public Property ExceptionDetails() As String
            Get
                Return Me.exceptionDetailsField
            End Get
            Set
                Me.exceptionDetailsField = value
            End Set
        End Property

        '''<remarks/>
        Public Property COMErrorCode() As Integer
            Get
                Return Me.cOMErrorCodeField
            End Get
            Set
                Me.cOMErrorCodeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property DataObjectErrorCode() As EBBErrorCodes
            Get
                Return Me.dataObjectErrorCodeField
            End Get
            Set
                Me.dataObjectErrorCodeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property MessageExceptionCode() As MessageExceptionCode
            Get
                Return Me.messageExceptionCodeField
            End Get
            Set
                Me.messageExceptionCodeField = value
            End Set
        End Property

        '''<remarks/>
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

End Namespace
