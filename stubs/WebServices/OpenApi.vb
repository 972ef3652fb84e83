' Stand-in for the online service's OpenAPI proxy (Eltelix.OpenAPI.Proxy.V1_0): each call is a JSON POST to
' <ConvioAPIURL>/<method> with the API key, user name and password; the online service's stand-in
' (stubs/OnlineService) answers it. An error answer raises ApiException with the service's message.
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Eltelix.OpenAPI.Proxy.V1_0.DTO

Namespace Eltelix.OpenAPI.Proxy.V1_0

    Public Class ApiException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Friend Module ApiClient
        ''' <summary>Posts the call and returns the service's answer as T.</summary>
        Function Post(Of T)(url As String, key As String, user As String, password As String, method As String, args As Object) As T
            Dim body = JObject.FromObject(If(args, New Object()), New JsonSerializer With {.NullValueHandling = NullValueHandling.Ignore})
            body("api_key") = key
            body("login_name") = user
            body("login_password") = password
            Using client As New WebClient With {.Encoding = Encoding.UTF8}
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                Dim answer As String
                Try
                    answer = client.UploadString(url.TrimEnd("/"c) & "/" & method, body.ToString())
                Catch ex As WebException When ex.Response IsNot Nothing
                    Dim text = New IO.StreamReader(ex.Response.GetResponseStream()).ReadToEnd()
                    Dim message As String = Nothing
                    Try
                        message = CStr(JObject.Parse(text)("errorMessage"))
                    Catch
                    End Try
                    Throw New ApiException(If(message, ex.Message))
                End Try
                Return JsonConvert.DeserializeObject(Of T)(answer)
            End Using
        End Function
    End Module

    Public NotInheritable Class Force
        Public NotInheritable Class UnlinkConstituent
            Public Shared Function GetResponse(url As String, key As String, user As String, password As String, request As UnlinkConstituentRequest) As UnlinkConstituentResponse
                Return Post(Of UnlinkConstituentResponse)(url, key, user, password, "UnlinkConstituent", request)
            End Function
        End Class

        Public NotInheritable Class MergeConstituents
            Public Shared Function GetResponse(url As String, key As String, user As String, password As String, request As MergeConstituentsRequest) As MergeConstituentsResponse
                Return Post(Of MergeConstituentsResponse)(url, key, user, password, "MergeConstituents", request)
            End Function
        End Class
    End Class

End Namespace

Namespace Eltelix.OpenAPI.Proxy.V1_0.Constituent

    Public NotInheritable Class DirtyConsById
        Public Shared Function GetResponse(url As String, key As String, user As String, password As String, dirty As Boolean, consIds As IEnumerable(Of Integer)) As dirtyConsByIdResult
            Return Post(Of dirtyConsByIdResult)(url, key, user, password, "DirtyConsById", New With {.dirty = dirty, .cons_ids = consIds})
        End Function
    End Class

    Public NotInheritable Class GetUser
        Public Shared Function GetResponse(url As String, key As String, user As String, password As String, memberId As String) As constituentRecord
            Return Post(Of constituentRecord)(url, key, user, password, "GetUser", New With {.member_id = memberId})
        End Function
    End Class

    Public NotInheritable Class IsEmailValid
        Public Shared Function GetResponse(url As String, key As String, user As String, password As String, email As String) As isEmailValidResult
            Return Post(Of isEmailValidResult)(url, key, user, password, "IsEmailValid", New With {.email = email})
        End Function
    End Class

End Namespace

Namespace Eltelix.OpenAPI.Proxy.V1_0.DTO

    Public Class UnlinkConstituentRequest
        Public ConvioId As String
        Public MemberId As String
    End Class

    Public Class UnlinkConstituentResponse
        Public Result As Boolean
        Public ResultSpecified As Boolean
        Public ErrorMessage As String
    End Class

    Public Enum MergeConstituentType
        unconfirmed
        confirmed
    End Enum

    Public Enum MergeResult
        failure
        success
    End Enum

    Public Class MergeConstituentsField
        Public UniversalAttrId As String
        Public Value As String
    End Class

    Public Class MergeConstituent
        Public ConvioId As String
        Public MemberId As String
        Public RevisionId As Integer
        Public ExternalRevisionId As Integer
        Public ConstituentType As MergeConstituentType
        Public Field As MergeConstituentsField()
    End Class

    Public Class MergeConstituentsRequest
        Public Constituent As MergeConstituent()
    End Class

    Public Class MergeConstituentsResponse
        Public Result As MergeResult
        Public ErrorMessage As String
    End Class

    Public Class constituentRecord
        Public cons_id As Integer
        Public member_id As String
        Public user_name As String
        Public email As String
        Public first_name As String
        Public last_name As String
    End Class

    Public Class dirtyConsByIdResult
        Public success As Boolean
    End Class

    Public Class isEmailValidResult
        Public valid As Boolean
    End Class

End Namespace
