Imports System

Namespace TransactionProcessing

''' <summary>
''' Describes a custom payment processor. The GUID is stored as an unchecked string. If omitted,
''' ImageFile is empty and HasOptions and SupportsMultiUser are False.
''' </summary>
Public Class CustomTransactionProcessorAttribute
    Inherits Attribute
    ''' <summary>
    ''' Each field is set once in the constructor and exposed only through a read-only property, so
    ''' the values never change after the attribute is built.
    ''' </summary>
    Private mTransTypeGuid As String
    Private msImageFile As String
    Private msDisplayName As String
    Private mbHasOptions As Boolean
    Private mbSupportsMultiUser As Boolean

    ''' <summary>
    ''' Optional arguments bind by position in the order ImageFile, HasOptions, SupportsMultiUser,
    ''' so setting SupportsMultiUser alone needs a named argument or explicit earlier values.
    ''' DisplayName is stored as given, even when Nothing or empty.
    ''' </summary>
    Public Sub New(ByVal TransactionTypeGuid As String, ByVal DisplayName As String, Optional ByVal ImageFile As String = "", Optional ByVal HasOptions As Boolean = False, Optional ByVal SupportsMultiUser As Boolean = False)
        Me.mTransTypeGuid = TransactionTypeGuid
        Me.msImageFile = ImageFile
        Me.msDisplayName = DisplayName
        Me.mbHasOptions = HasOptions
        Me.mbSupportsMultiUser = SupportsMultiUser
    End Sub

    Public ReadOnly Property TransactionTypeGuid() As String
        Get
            Return mTransTypeGuid
        End Get
    End Property

    Public ReadOnly Property ImageFile() As String
        Get
            Return msImageFile
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return msDisplayName
        End Get
    End Property


    ''' <summary>
    ''' This flag and SupportsMultiUser are returned as stored, and no code in this class acts on
    ''' them.
    ''' </summary>
    Public ReadOnly Property HasOptions() As Boolean
        Get
            Return mbHasOptions
        End Get
    End Property

    Public ReadOnly Property SupportsMultiUser() As Boolean
        Get
            Return mbSupportsMultiUser
        End Get
    End Property
End Class

End Namespace
