Namespace Serialization
''' <summary>
''' Class that allows someone to serialize various objects in runtime defined order into the base64 string component.
''' </summary>
''' <remarks>Currently only works with objects marked serializable.</remarks>
<Serializable()> _
Public Class PortableObjects : Inherits BBSerializableObject


#Region "Events"

#End Region

#Region "Declarations"

  ''' <summary>
  ''' Created on first use by Objects and serialized with the rest of the fields.
  ''' </summary>
  Private _ObjectsToSerialize As ArrayList

#End Region

#Region "Constructors"

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal ObjectToSerialize As Object)
    MyBase.New()
    Me.AddObject(ObjectToSerialize)
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

#End Region

#Region "Properties"

  Public Sub AddObject(ByVal ObjectToSerialize As Object)
    Me.Objects.Add(ObjectToSerialize)
  End Sub

  ''' <summary>
  ''' Returns False when the list is empty or nothing matches, because the function reaches its end
  ''' without a return value.
  ''' </summary>
  Public Function ContainsType(ByVal TypeToLookFor As Type) As Boolean
    For Each o As Object In Me.Objects
      If MyTypeOf(o, TypeToLookFor) Then
        Return True
      End If
    Next
  End Function

  ''' <summary>
  ''' Matches the exact type, any subclass of it, or an implemented interface found by its full
  ''' name.
  ''' </summary>
  Private Function MyTypeOf(ByVal o As Object, ByVal t As Type) As Boolean
    Dim objectType As Type

    objectType = o.GetType

    ' check for direct match
    If objectType.Equals(t) Then
      Return True
    End If

    ' check for derivation if t is a class
    If objectType.IsSubclassOf(t) Then
      Return True
    End If

    ' Check for implementation of interface if t is an interface
    If t.IsInterface AndAlso Not objectType.GetInterface(t.FullName) Is Nothing Then
      Return True
    End If
  End Function

  Public ReadOnly Property Objects() As ArrayList
    Get
      If _ObjectsToSerialize Is Nothing Then
        ' Starts with capacity 1, since the usual case is a single object.
        _ObjectsToSerialize = New ArrayList(1)
      End If
      Return _ObjectsToSerialize
    End Get
  End Property

  ''' <summary>
  ''' An object that matches several of the given types is added once for each match, so the result
  ''' can hold duplicates.
  ''' </summary>
  Public Function GetObjectsOfType(ByVal TypesToReturn() As Type) As ArrayList

    Dim rv As New ArrayList(Me.Objects.Count)

    For Each o As Object In Me.Objects
      For Each TypeToReturn As Type In TypesToReturn
        If MyTypeOf(o, TypeToReturn) Then

          rv.Add(o)

        End If
      Next
    Next

    Return rv

  End Function

  Public Function GetObjectsOfType(ByVal TypeToReturn As Type) As ArrayList
    Return GetObjectsOfType(New Type() {TypeToReturn})
  End Function

#End Region

End Class
End Namespace
