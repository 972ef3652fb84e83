Namespace Serialization
''' <summary>
''' Serializable object that allows quick and easy serialization of objects
''' However, each derived subclass should add its own versioning scheme which
''' can be accessed by calling the SerializationHelper library.
''' </summary>
''' <remarks>This object will serialize version data and you should implement your
''' own versioning, or none at all.</remarks>
<Serializable()> _
Public Class BBSerializableException
  Inherits System.ApplicationException
  Implements System.Runtime.Serialization.IDeserializationCallback

  ''' <summary>
  ''' Exception's own fields pass through ApplicationException's serialization. This class adds the
  ''' field-by-name copy only for itself and its subclasses. NonSerialized keeps these two fields
  ''' out of that copy.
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
  ''' Base construct for classes that inherit this.
  ''' </summary>
  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub

  ''' <summary>
  ''' Base construct for classes that inherit this
  ''' </summary>
  Public Sub New(ByVal message As String, ByVal innerException As Exception)
    MyBase.New(message, innerException)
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

    MyBase.New(info, context)

    ' Save these for the other code :-)
    m_savedSI = info
    ' The base constructor above has already restored Exception's fields. Subclass fields wait for
    ' OnDeserialization.
    m_savedContext = context

  End Sub

#Region "IDeserializationCallback Members"

  Protected Overridable Sub OnDeserialization(ByVal sender As Object) _
    Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization

    ' Limited to BBSerializableException and its subclasses, because Exception's fields were
    ' restored by the base constructor under its own keys.
    SerializationHelper.DefaultISerializableCtor(Me, m_savedSI, m_savedContext, GetType(BBSerializableException))

    ' Re-Initialize all variables
    m_savedSI = Nothing
    ' Drops the saved data once it has been used, so it can be collected.
    m_savedContext = Nothing
  End Sub

#End Region

  ''' <summary>
  ''' Override this function to serialize anything other than what the
  ''' BBSerializableObject grabs by default, or does it automaticly... right i prob should...
  ''' </summary>
  Public Overrides Sub GetObjectData( _
    ByVal info As System.Runtime.Serialization.SerializationInfo, _
    ByVal context As System.Runtime.Serialization.StreamingContext)

    ' Base class will serialize base members
    MyBase.GetObjectData(info, context)

    ' Save the version info
    SerializationHelper.DefaultGetObjectData(Me, info, context, GetType(BBSerializableException))

  End Sub

End Class
End Namespace
