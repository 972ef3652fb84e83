Imports System.Data
Imports Eltelix.Web.Content.Common
Imports Xunit

Public Class Library008Tests
    <Fact>
    Public Sub ZipRoundTripsADataSet()
        Dim ds As New DataSet("Gifts")
        ds.Tables.Add("Gift").Columns.Add("Donor", GetType(String))
        ds.Tables(0).Rows.Add("Ann Lee")
        ' The DataSet round-trips through Zip and UnZip as is. It is switched to binary remoting
        ' format before the DSCompression round trip.
        Dim back = CType(ZipLibrary.UnZip(ZipLibrary.Zip(ds)), DataSet)
        Assert.Equal("Ann Lee", back.Tables("Gift").Rows(0)("Donor"))
        ds.RemotingFormat = SerializationFormat.Binary
        Assert.Equal("Ann Lee", DSCompression.DecompressDataSet(DSCompression.CompressDataSet(ds)).Tables("Gift").Rows(0)("Donor"))
        ' Data that holds any other type is refused, not built.
        Dim other As New Uri("http://example.org/give")
        ' A Uri packed either way is refused with SerializationException by both readers.
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Function() ZipLibrary.UnZip(ZipLibrary.Zip(other)))
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Function() DSCompression.DecompressDataSet(Compression.Compress(other)))
    End Sub

    <Fact>
    Public Sub ConvertsBetweenTimeZones()
        App.MAXUNIXDATE = New Date(2038, 1, 19) ' as the web host sets it
        ' 16:30 UTC on 1 July is 12:30 in New York, which is four hours behind UTC on daylight
        ' time. Converting back gives 16:30 again.
        Dim local = App.ConvertUTCToTimeZoneTime(New Date(2024, 7, 1, 16, 30, 0), "America/New_York")
        Assert.Equal(New Date(2024, 7, 1, 12, 30, 0), local)
        Assert.Equal(New Date(2024, 7, 1, 16, 30, 0), App.ConvertTimeZoneToUTCTime(local, "America/New_York"))
    End Sub

    <Fact>
    Public Sub UnknownTimeZoneIsRefused()
        ' An unknown zone's display name is its ID as given, while converting with that zone
        ' throws ArgumentException.
        Assert.Equal("Mars/Olympus", App.GetTimeZoneDisplayName("Mars/Olympus"))
        Assert.Throws(Of ArgumentException)(Function() App.ConvertUTCToTimeZoneTime(New Date(2024, 7, 1), "Mars/Olympus"))
    End Sub

    <Fact>
    Public Sub CreditCardCheckKnowsAVisaAndRefusesABadNumber()
        Assert.Equal(App.CreditCardType.Visa, App.GetCardNumberType("4111 1111 1111 1111"))
        ' This number differs from the Visa number above only in its last digit, and it fails
        ' validation.
        Assert.False(App.ValidateCardNumber("4111111111111112"))
    End Sub
End Class
