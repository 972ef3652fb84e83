' Stand-in for the online service adapter's plug-in options (Eltelix.WebServices.Adapter.RE.LO.Options and
' the settings it holds): one row of the plug-in's LuminateOptions table (created by a revision script),
' the options in the XML form of DataContractSerializer.
Imports System.IO
Imports System.Runtime.Serialization
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.RELibB

Namespace Eltelix.WebServices.Adapter.RE.LO

    Public Class ManualReviewSettings
        Public ReviewUnmatchedNewConstituents As Boolean
        Public ReviewLinkedConstituents As Boolean
        Public ManualReviewQueryID As Integer
    End Class

    ''' <summary>A currency's country (the host's country object).</summary>
    Public Class CountryWrapper
        Public ID As Integer
        Public CountryDescription As String
        Public Symbol As String
        Public Rate As Double

        Public Shared Function LoadFromByID(lookupId As Integer, sessionContext As IBBSessionContext) As CountryWrapper
            Dim country As New CCountry
            country.Init(sessionContext)
            country.Load(lookupId)
            Return New CountryWrapper With {.ID = lookupId, .CountryDescription = CStr(country.Fields(ECOUNTRY_CODESFields.DESCRIPTION)),
                                            .Symbol = CStr(country.Fields(ECOUNTRY_CODESFields.CURRENCYSYMBOL))}
        End Function
    End Class

    Public Class Options
        Public Const OptionsRevision As Integer = 1

        <IgnoreDataMember> Public Property SessionContext As Object
        Public ConvioAPIURL As String
        Public ConvioAPIKey As String
        Public ConvioAPIUsername As String
        Public ConvioAPIPassword As String
        Public IsEncrypted As Boolean
        Public RevisionID As Integer
        Public NumberOfTxnsToShow As Integer = 1000
        Public NumberOfFunds As Integer
        Public NumberOfAppeals As Integer
        Public NumberOfCampaigns As Integer
        Public AddressCodeTableEntryID As Integer
        Public SignupConstitCodeTableEntryID As Integer
        Public IndDefaultsEnabled As Boolean
        Public IndDefaultSetID As Integer
        Public OrgDefaultsEnabled As Boolean
        Public OrgDefaultSetID As Integer
        Public IsDebugMode As Boolean
        Public RemoveDebugLogs As Boolean
        Public Countries As New Dictionary(Of String, CountryWrapper)
        Public ManualReviewSettings As ManualReviewSettings
        Public ConstitMatchingSearchFields As DataTable

        Public Sub New(sessionContext As Object)
            Me.SessionContext = sessionContext
        End Sub

        Private Sub New()
        End Sub

        ''' <summary>Whether the matching field (a FIELDID of ConstitMatchingSearchFields) is checked.</summary>
        Public Function ConstituentSearchFieldIsChecked(fieldId As Integer) As Boolean
            If ConstitMatchingSearchFields Is Nothing Then Return False
            Return ConstitMatchingSearchFields.Select("FIELDID = " & fieldId).Any(Function(r) CBool(r("CHECKED")))
        End Function

        ''' <summary>The stored options, or Nothing when none are stored.</summary>
        Public Shared Function Load(sessionContext As Object) As Options
            EnsureTable()
            Dim stored = HostDatabase.Database.Current.Scalar("SELECT Data FROM dbo.LuminateOptions WHERE ID = 1")
            If stored Is Nothing OrElse TypeOf stored Is DBNull Then Return Nothing
            Using r As New StringReader(CStr(stored))
                Using x = Xml.XmlReader.Create(r)
                    Dim o = CType(New DataContractSerializer(GetType(Options)).ReadObject(x), Options)
                    o.SessionContext = sessionContext
                    Return o
                End Using
            End Using
        End Function

        Public Sub Save()
            EnsureTable()
            Dim sb As New Text.StringBuilder()
            Using x = Xml.XmlWriter.Create(sb)
                Dim ser As New DataContractSerializer(GetType(Options))
                ser.WriteObject(x, Me)
            End Using
            Dim db = HostDatabase.Database.Current
            db.Execute("DELETE FROM dbo.LuminateOptions WHERE ID = 1")
            db.Execute("INSERT INTO dbo.LuminateOptions (ID, Data) VALUES (1, @p0)", sb.ToString())
        End Sub

        ''' <summary>Options are read at start-up, before the revisions run: their table's revision runs first.</summary>
        Private Shared Sub EnsureTable()
            HostDatabase.Database.Current.RunScript(Revisions.GetRevision(OptionsRevision).Command)
        End Sub
    End Class

End Namespace
