Namespace Serialization
''' <summary>
''' Serializable object that allows quick and easy serialization of objects
''' However, each derived subclass should add its own versioning scheme which
''' can be accessed by calling the SerializationHelper library.
''' </summary>
''' <remarks>This object will serialize version data and you should implement your
''' own versioning, or none at all.</remarks>
<Serializable()> _
Public Class BBSerializableObject
  Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

  ''' <summary>
  ''' NonSerialized keeps these out of GetSerializableMembers, so they are never written with the
  ''' object.
  ''' </summary>
  <NonSerialized()> Private m_savedSI As System.Runtime.Serialization.SerializationInfo
  <NonSerialized()> Private m_savedContext As System.Runtime.Serialization.StreamingContext

  ''' <summary>
  ''' Base construct for classes that inherit this. Is here since there is no
  ''' default constructor in the ancestor.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Deserialize your class if you override the other routine!
  ''' </summary>
  Protected Sub New( _
    ByVal info As System.Runtime.Serialization.SerializationInfo, _
    ByVal context As System.Runtime.Serialization.StreamingContext)
    ' If you override this, you @MUST@ call it first!
    ' But Im goign to try it out anyway actually, thats the only way this will be free up,
    ' not force you to call this function.....

    ' Save these for the other code :-)
    m_savedSI = info
    ' Fields are not filled here. Restoring waits for OnDeserialization, which the formatter calls
    ' after the whole graph is built, so referenced objects are complete by then.
    m_savedContext = context

  End Sub


  ''' <summary>
  ''' Override this function to serialize anything other than what the
  ''' BBSerializableObject grabs by default, or does it automaticly... right i prob should...
  ''' </summary>
  Protected Overridable Sub GetObjectData( _
    ByVal info As System.Runtime.Serialization.SerializationInfo, _
    ByVal context As System.Runtime.Serialization.StreamingContext) _
    Implements System.Runtime.Serialization.ISerializable.GetObjectData

    SerializationHelper.DefaultGetObjectData(Me, info, context)

  End Sub

#Region "IDeserializationCallback Members"

  Protected Overridable Sub OnDeserialization(ByVal sender As Object) _
    Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization

    ' Fills every serializable field of the runtime type, including subclass fields, so subclasses
    ' need not restore their own.
    SerializationHelper.DefaultISerializableCtor(Me, m_savedSI, m_savedContext)

    ' Re-Initialize all variables
    m_savedSI = Nothing
    ' Drops the saved data once it has been used, so it can be collected.
    m_savedContext = Nothing
  End Sub

#End Region

End Class
End Namespace
