' Reads a JSON tree in which each node has an "@name", child "Data" nodes and "Field" entries
' whose text sits under "$". Reading goes through DataJsonConverter. It accepts either a single
' object or an array for "Data" and "Field", so a lone child still becomes a one-item list. Nested
' nodes come back through the same converter, so the whole tree is read recursively.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Collections.Generic

Namespace Serializer
''' <summary>
''' The attribute sends every Data read, including each list element and each nested child, through
''' DataJsonConverter.
''' </summary>
<JsonConverter(GetType(DataJsonConverter))>
Friend Class Data
    <JsonProperty("@name")>
    Public Property Name As String
    <JsonProperty("Data")>
    Public Property Data As List(Of Data)
    
    <JsonProperty("Field")>
    Public Property Fields As List(Of Field)

    Public Shared Function DeserializeJson(value As String) As Data
        Return JsonConvert.DeserializeObject(Of Data)(value)
    End Function
End Class

Friend Class Field
    <JsonProperty("@name")>
    Public Property Name As String
    <JsonProperty("$")>
    Public Property Value As String    
End Class


Friend Class DataJsonConverter
    Inherits JsonConverter

    Public Overrides Function CanConvert(ByVal objectType As Type) As Boolean
        Return GetType(Data).IsAssignableFrom(objectType)
    End Function

    Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
        ' The whole object is loaded so its properties can be checked by name, and unknown names
        ' are skipped.
        Dim jo As JObject = JObject.Load(reader)
        Dim result As New Data

        For Each prop As JProperty In jo.Properties
            Select Case prop.Name
                Case "@name"
                    result.Name = prop.Value.ToString()
                Case "Data"
                    result.Data = DeserializeArrayOrObject(Of Data)(prop)
                Case "Field"
                    result.Fields = DeserializeArrayOrObject(Of Field)(prop)
            End Select
            
        Next
        Return result
    End Function

    Function DeserializeArrayOrObject(Of T)(prop As JProperty) As List(Of T)
        
        If prop.Value.Type = JTokenType.Array Then
            Return JsonConvert.DeserializeObject(Of List(Of T))(prop.Value.ToString())
        ElseIf prop.Value.Type = JTokenType.Object Then
            Return New List(Of T) From {JsonConvert.DeserializeObject(Of T)(prop.Value.ToString())}
        End If
        Return Nothing
    End Function
    Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
        Throw New NotImplementedException()
    End Sub
End Class
End Namespace
