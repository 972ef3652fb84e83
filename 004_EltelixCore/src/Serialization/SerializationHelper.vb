Namespace Serialization
''' <summary>
''' Saves and restores an object's fields by name, together with a version stamp, so that field
''' order and added fields do not break older data.
''' </summary>
Public Module SerializationHelper

#Region "Version Numbers"

  ''' <summary>
  ''' Default value returned by GetBBObjectVersionNumber when there is no
  ''' version info in the serialization data.
  ''' </summary>
  Public Const VERSION_NONE As Integer = 0

  ''' <summary>
  ''' Version number of this release
  ''' </summary>
  Public Const VERSION_1 As Integer = 1

  ''' <summary>
  ''' The current (latest) version of the SerializationHelper library.
  ''' </summary>
  Public Const VERSION_CURRENT As Integer = 1

  ''' <summary>
  ''' Key stored in the version information dictionary that represents the version.
  ''' </summary>
  Public Const VERSION_KEY As String = "BB_CORE_SERIALIZE_VERSION"

  ''' <summary>
  ''' Get the version number of an object that inherits from either BBSerializableObject,
  ''' BBSerializableException or calls D...(etc).
  ''' </summary>
  ''' <remarks>If the object hasn't been serialized before then VERSION_NONE will be returned</remarks>
  Public Function GetBBObjectVersionNumber(ByVal info As System.Runtime.Serialization.SerializationInfo) As Integer
    Dim o As Object

    ' GetValueIfPresent swallows a missing key and returns Nothing, so data written without a
    ' stamp reads as VERSION_NONE.
    o = GetValueIfPresent(info, VERSION_KEY, GetType(Integer))
    If o Is Nothing Then
      Return VERSION_NONE
    Else
      Return DirectCast(o, Integer)
    End If

  End Function

#End Region

#Region "Default ISerializable functions"

  ''' <summary>
  ''' Deserializes data given a SerializationInfo, StreamingContext and the object itself.
  ''' </summary>
  ''' <param name="o">The object that contains the serialization information</param>
  ''' <param name="info">The SerializationInfo that contains serialized data</param>
  ''' <param name="context">The StreamingContext from which to deserialize the data from</param>
  ''' <remarks>You can call this from your objects constructor to deserialize them by simply
  ''' calling SerializationHelper.DefaultISerializableCtor( _
  ''' (object)me, info, context).
  ''' This function will handle Shared/Static, Private, Public, old and renamed members without
  ''' problems.</remarks>
  Public Sub DefaultISerializableCtor( _
    ByVal o As Object, _
    ByVal info As System.Runtime.Serialization.SerializationInfo, _
    ByVal context As System.Runtime.Serialization.StreamingContext)

    DefaultISerializableCtor(o, info, context, Nothing)

  End Sub

  ''' <summary>
  ''' Deserializes data given a SerializationInfo, StreamingContext and the object itself
  ''' limited to those classes (inherited or this) lower than the lowestBaseTypeToInclude
  ''' </summary>
  ''' <param name="o">The object that contains the serialization information</param>
  ''' <param name="info">The SerializationInfo that contains serialized data</param>
  ''' <param name="context">The StreamingContext from which to deserialize the data from</param>
  ''' <param name="lowestBaseTypeToInclude">The lowest base type to serialize members from</param>
  ''' <remarks>You can call this from your objects constructor to deserialize them by simply
  ''' calling SerializationHelper.DefaultISerializableCtor( _
  ''' (object)me, info, context).
  ''' This function will handle Shared/Static, Private, Public, old and renamed members without
  ''' problems.</remarks>
  Public Sub DefaultISerializableCtor( _
    ByVal o As Object, _
    ByVal info As System.Runtime.Serialization.SerializationInfo, _
    ByVal context As System.Runtime.Serialization.StreamingContext, _
    ByVal lowestBaseTypeToInclude As Type)

    Dim olderVersion As Integer
    Dim fi As System.Reflection.FieldInfo
    Dim i As Integer
    Dim fields As System.Reflection.MemberInfo()
    Dim value As Object

    olderVersion = SerializationHelper.GetBBObjectVersionNumber(info)

    ' This is the same member query that DefaultGetObjectData uses. Fields marked NonSerialized
    ' are left out, and inherited private fields are included.
    fields = System.Runtime.Serialization.FormatterServices.GetSerializableMembers( _
      o.GetType(), context)

      For i = 0 To fields.GetUpperBound(0)

        ' When lowestBaseTypeToInclude is Nothing, every field is restored. Otherwise only fields
        ' declared in that type or its subclasses are restored, so ancestor fields stay with the
        ' ancestor's own serialization.
        If lowestBaseTypeToInclude Is Nothing OrElse _
           fields(i).DeclaringType.IsSubclassOf(lowestBaseTypeToInclude) OrElse _
           fields(i).DeclaringType Is lowestBaseTypeToInclude Then

          fi = CType(fields(i), System.Reflection.FieldInfo)

          ' Values are looked up by field name only. A renamed field finds no value and keeps its
          ' constructor default.
          value = GetValueIfPresent(info, fi.Name, fi.FieldType)

          ' Nothing means the value was absent, unreadable or stored as Nothing. In each case the
          ' field is left untouched rather than cleared.
          If Not value Is Nothing Then
            fi.SetValue(o, value)
          End If

        End If

      Next i

  End Sub

  ''' <summary>
  ''' Function that will attempt to get a value from info given a variable name and its type
  ''' </summary>
  ''' <remarks>This function will work for any Immutable type (ValueType or if the object is Sealed),
  ''' otherwise it will try to deserialize a System.Object.</remarks>
  Public Function GetValueIfPresent( _
    ByVal info As System.Runtime.Serialization.SerializationInfo, _
    ByVal valueName As String, _
    ByVal valueType As Type) As Object

    Dim result As Object = Nothing
    Dim res As Object

    Try
      ' Value types and sealed types are requested as their own type so the formatter converts
      ' them. Any other type is read back as Object.
      If valueType.IsValueType OrElse valueType.IsSealed Then

        ' Delegate types are sealed, but DefaultGetObjectData never writes them, so the read is
        ' skipped and the result stays Nothing.
        If valueType.IsSubclassOf(GetType(MulticastDelegate)) Then
          GoTo TryDeserializeAsObject
        End If

        ' Enums are written as their name (see DefaultGetObjectData), so a string is parsed back.
        ' Any other stored form is returned as read.
        If valueType.IsEnum Then
          ' We should look for a string value
          res = info.GetValue(valueName, GetType(Object))

          If TypeOf res Is String Then
            ' Convert this as appropriate!
            result = [Enum].Parse(valueType, CType(res, String))
          Else
            result = res
          End If
        Else
          result = info.GetValue(valueName, valueType)
        End If

      Else
        result = info.GetValue(valueName, GetType(Object))
TryDeserializeAsObject:
      End If
    Catch ex As Exception
      ' Nothing is fine! Just truck on ahead though...
    End Try

    ' Any exception, including a missing key, ends here with Nothing.
    Return result

  End Function

  ''' <summary>
  ''' Serializes data given a SerializationInfo, StreamingContext and the object itself
  ''' </summary>
  ''' <param name="objectToSerialize">The object that needs to be serialized</param>
  ''' <param name="info">The SerializationInfo that contains serialized data</param>
  ''' <param name="context">The StreamingContext from which to deserialize the data from</param>
  ''' <remarks>You can call this from your objects GetObjectData function to serialize them by
  ''' simply calling SerializationHelper.DefaultGetObjectData( _
  ''' (object)me, info, context).
  ''' This function will handle Shared/Static, Private, Public, old and renamed members without
  ''' problems.</remarks>
  Public Sub DefaultGetObjectData( _
    ByVal objectToSerialize As Object, _
    ByVal info As System.Runtime.Serialization.SerializationInfo, _
    ByVal context As System.Runtime.Serialization.StreamingContext)

    DefaultGetObjectData(objectToSerialize, info, context, Nothing)

  End Sub

  ''' <summary>
  ''' Serializes data given a SerializationInfo, StreamingContext and the object itself
  ''' limited to those classes (inherited or this) lower than the
  ''' lowestBaseTypeToInclude.
  ''' </summary>
  ''' <param name="objectToSerialize">The object that needs to be serialized</param>
  ''' <param name="info">The SerializationInfo that contains serialized data</param>
  ''' <param name="context">The StreamingContext from which to deserialize the data from</param>
  ''' <remarks>You can call this from your objects GetObjectData function to serialize them by
  ''' simply calling SerializationHelper.DefaultGetObjectData( _
  ''' (object)me, info, context).
  ''' This function will handle Shared/Static, Private, Public, old and renamed members without
  ''' problems.</remarks>
  Public Sub DefaultGetObjectData( _
    ByVal objectToSerialize As Object, _
    ByVal info As System.Runtime.Serialization.SerializationInfo, _
    ByVal context As System.Runtime.Serialization.StreamingContext, _
    ByVal lowestBaseTypeToInclude As Type)

    Dim fi As System.Reflection.FieldInfo
    Dim i As Integer
    Dim fields As System.Reflection.MemberInfo()
    Dim data As Object()

    ' Every call writes the stamp, including the call BBSerializableException makes after its base
    ' class has written its own values.
    info.AddValue(VERSION_KEY, VERSION_CURRENT, GetType(Integer))

    fields = System.Runtime.Serialization.FormatterServices.GetSerializableMembers( _
      objectToSerialize.GetType(), context)

    ' The values come back in the same order as fields, so data(i) belongs to fields(i).
    data = System.Runtime.Serialization.FormatterServices.GetObjectData( _
      objectToSerialize, fields)

    For i = 0 To fields.GetUpperBound(0)

      If lowestBaseTypeToInclude Is Nothing OrElse _
         fields(i).DeclaringType.IsSubclassOf(lowestBaseTypeToInclude) OrElse _
         fields(i).DeclaringType Is lowestBaseTypeToInclude Then

        fi = CType(fields(i), System.Reflection.FieldInfo)

        ' BaseType is Nothing when the field is declared as Object or as an interface. Such fields
        ' are always written.
        If Not fi.FieldType.BaseType Is Nothing Then

          ' Delegate fields, such as event handlers, are never written. The test looks only at the
          ' direct base type, MulticastDelegate.
          If Not fi.FieldType.BaseType.Equals(GetType(MulticastDelegate)) Then
            ' Add the value as usual, but check Enums
            If fi.FieldType.IsEnum Then
              ' An enum is stored by name. For example, a DayOfWeek field holding 1 is stored as
              ' "Monday" and read back by Enum.Parse.
              info.AddValue(fi.Name, data(i).ToString)
            Else
              info.AddValue(fi.Name, data(i), fi.FieldType)
            End If
          End If

        Else
          ' Add the value since the objects class is just object with no subclassed type
          info.AddValue(fi.Name, data(i), fi.FieldType)
        End If

      End If

    Next i

  End Sub

#End Region

End Module
End Namespace
