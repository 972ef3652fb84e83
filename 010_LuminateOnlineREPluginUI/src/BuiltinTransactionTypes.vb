' Keeps the plugin's transaction types in a Hashtable keyed by GUID string, filled in the
' constructor with the constituent type and the gifts-and-registrations type. The public Add
' overloads wrap a host-supplied Type in a plain BuiltinTransactionType. Item looks a type up by
' key, and Count and Items expose the table. Hashtable.Add throws on a duplicate key, so adding a
' GUID already present fails.
Imports System.ComponentModel

Imports RalsaTec.TransactionProcessing


<CLSCompliant(False)>
Public Class BuiltinTransactionTypes
    Implements ITransactionTypes

    ''' <summary>
    ''' Uses the default key comparison, so lookups through Item are case-sensitive.
    ''' </summary>
    Private mhtProcessors As New Hashtable
    Private mPlugin As Plugin

    Public Sub New(ByVal oPlugin As Plugin)
        mPlugin = oPlugin
        Call LoadBuiltinTypes()
    End Sub

    Public Function Add(ByVal guid As String, ByVal type As Type, ByVal DisplayName As String, ByVal ImageFile As String, ByVal HasOptions As Boolean, ByVal SupportsMultiUser As Boolean) As ITransactionType Implements ITransactionTypes.Add
        ' Delegates with a starting count of 0.
        Return Add(guid, type, DisplayName, ImageFile, HasOptions, SupportsMultiUser, 0)
    End Function

    Public Function Add(ByVal guid As String, ByVal type As Type, ByVal DisplayName As String, ByVal ImageFile As String, ByVal HasOptions As Boolean, ByVal SupportsMultiUser As Boolean, ByVal count As Integer) As ITransactionType Implements ITransactionTypes.Add
        Dim oVanillaType As New BuiltinTransactionType(count, guid, DisplayName, ImageFile, type, mPlugin)
        ' Keyed by the Guid stored in the new object. HasOptions and SupportsMultiUser are not
        ' passed on, so the new type reports False for both.
        mhtProcessors.Add(oVanillaType.Guid, oVanillaType)
        Return oVanillaType
    End Function

    ' this allows a type to be overridden
    Private Function Add(ByVal oType As ITransactionType) As ITransactionType
        ' Returns Nothing rather than the added type; the calls in LoadBuiltinTypes ignore the
        ' result.
        mhtProcessors.Add(oType.Guid, oType)
        Return Nothing

    End Function

    Public ReadOnly Property Count() As Integer Implements ITransactionTypes.Count
        Get
            ' Counts keys, not distinct objects, so the gift type registered under extra keys is
            ' counted more than once.
            Return mhtProcessors.Count
        End Get
    End Property

    Public ReadOnly Property Item(ByVal guid As String) As ITransactionType Implements ITransactionTypes.Item
        Get
            If mhtProcessors.ContainsKey(guid) Then
                Return CType(mhtProcessors(guid), ITransactionType)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Items() As ICollection Implements ITransactionTypes.Items
        Get
            Return mhtProcessors.Values
        End Get
    End Property

    ''' <summary>
    ''' Called from the constructor; a second call would repeat the same keys and throw.
    ''' </summary>
    Public Sub LoadBuiltinTypes()
        Me.Add(New ConstituentTransactionType(mPlugin))
        Dim oGiftTransType As New LuminateOnlineREPluginUI.GiftsAndRegistrationsTransactionType(mPlugin)
        Me.Add(oGiftTransType)
        ' The same gift instance also answers for these two GUIDs, which match the registration
        ' branches in BuildTransactionDetailsBlock.
        mhtProcessors.Add("F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", oGiftTransType)
        mhtProcessors.Add("C35B3AFF-E7F3-4940-9F22-914A61982D6F", oGiftTransType)
    End Sub

End Class
