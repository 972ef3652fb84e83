Imports System.IO
Imports System.Data
Imports Eltelix.Core.BBCommands
Imports Eltelix.Core.Exceptions
Imports Eltelix.Core.Export
Imports Eltelix.Core.UtilityCode
Imports Xunit

Public Class Library004Tests
    ''' <summary>
    ''' Builds a new character-delimited writer on each call, taken from ExportWriter's format
    ''' implementor, so settings do not carry over between uses.
    ''' </summary>
    Private Shared Function CsvWriter() As ExportImplementor_CharacterDelimited
        Return CType(New ExportWriter(ExportFormats.CharacterDelimited).FormatImplementor, ExportImplementor_CharacterDelimited)
    End Function

    <Fact>
    Public Sub ExportsADataTableAsCsv()
        Dim table As New DataTable("Gift")
        table.Columns.Add("Donor", GetType(String))
        table.Columns.Add("Amount", GetType(Decimal))
        table.Rows.Add("Ann Lee", 25D)
        ' The second gift has no amount, and the export writes it as an empty quoted field.
        table.Rows.Add("Bo Chan", DBNull.Value)
        ' GetTempFileName has already created the file, yet this two-argument ExportData still
        ' writes into it.
        Dim file = Path.GetTempFileName()
        Dim csv = CsvWriter()
        csv.CreateHeader = True
        csv.ExportData(table, file)
        ' The header comes first and every value is quoted; 25D is written as 25. The record count
        ' of 2 excludes the header.
        Assert.Equal({"""Donor"",""Amount""", """Ann Lee"",""25""", """Bo Chan"","""""}, IO.File.ReadAllLines(file))
        Assert.Equal(2, csv.NumberOfRecordsExported)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ExcelExportOfAQueryKeepsTextCodesAsText()
        Dim db = HostDatabase.Database.Open(Path.GetTempFileName())
        Dim file = Path.GetTempFileName()
        Using cn As New SqlClient.SqlConnection(db.ConnectionString)
            cn.Open()
            Dim excel = CType(New ExportWriter(ExportFormats.Excel).FormatImplementor, ExportImplementor_Excel)
            excel.OpenInExcel = False
            ' The expected cell shows the text code '007' written with a leading apostrophe and
            ' the number left as 7. The file is HTML-decoded first so the match does not depend on
            ' how the apostrophe is encoded.
            excel.ExportData("SELECT '007' AS Code, 7 AS Amount", cn, file)
        End Using
        Assert.Contains("<td>'007</td><td>7</td>", Net.WebUtility.HtmlDecode(IO.File.ReadAllText(file)))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub CsvExportRefusesAnExistingFileAndABadSeparator()
        Dim file = Path.GetTempFileName()
        ' With False as the third argument, ExportData throws EltelixException for the temp file
        ' that already exists. A # separator is refused with the message shown.
        Assert.Throws(Of EltelixException)(Sub() CsvWriter().ExportData(New DataTable(), file, False))
        Assert.Equal("Invalid separator character", Assert.ThrowsAny(Of Exception)(Sub() CsvWriter().Separator = "#").Message)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub CryptoRoundTripsAndRefusesAnEmptyKey()
        Dim crypto As New Crypto(Crypto.Providers.TripleDES)
        Dim encrypted = crypto.Encrypt("account 12345", "site key")
        Assert.NotEqual("account 12345", encrypted)
        ' A second Crypto instance decrypts the text, so reading it back needs only the same
        ' provider and key, not the encrypting instance.
        Assert.Equal("account 12345", New Crypto(Crypto.Providers.TripleDES).Decrypt(encrypted, "site key"))
        Assert.Equal("Invalid key specified", Assert.ThrowsAny(Of Exception)(Function() crypto.Encrypt("x", "")).Message)
    End Sub

    <Fact>
    Public Sub CommandSavesAndLoadsAsSoap()
        ' Serialize gives a SOAP envelope. Deserialize restores the ID, text and checked state,
        ' and throws EltelixException for text that is not a saved command.
        Dim soap = New BBCommand("SAVE", "Save", True, True, True, "File", Nothing).Serialize()
        Assert.Contains("SOAP-ENV:Envelope", soap)
        Dim loaded = BBCommand.Deserialize(soap)
        Assert.Equal("SAVE", loaded.ID)
        Assert.Equal("Save", loaded.Text)
        Assert.True(loaded.Checked)
        Assert.Throws(Of EltelixException)(Function() BBCommand.Deserialize("not a saved command"))
    End Sub

    <Fact>
    Public Sub PortableObjectsAreReadBack()
        Dim bag As New Eltelix.Core.Serialization.PortableObjects("Ann Lee")
        bag.AddObject(42)
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Dim stream As New MemoryStream()
        formatter.Serialize(stream, bag)
        stream.Position = 0
        Dim back = CType(formatter.Deserialize(stream), Eltelix.Core.Serialization.PortableObjects)
        ' The name given to the constructor comes back as the first object, ahead of the added 42.
        Assert.Equal(New Object() {"Ann Lee", 42}, back.Objects.ToArray())
    End Sub

    <Fact>
    Public Sub AsaConnectionStringLinksTheHostOnce()
        Dim asa As New Eltelix.Core.ASA.ASAConnectionString With {.ServerName = "re7srv", .DBName = "re7", .HostName = "10.0.0.5", .UserName = "dba"}
        ' The parts appear in this order: server, database name, link to the host, then user.
        Assert.Contains("ENG=re7srv;DBN=re7;LINKS=tcpip(10.0.0.5);User ID=dba;", asa.ToString())
        ' A host named after a first ToString is still linked.
        Dim later As New Eltelix.Core.ASA.ASAConnectionString With {.ServerName = "re7srv"}
        ' ToString runs before HostName is set, so the assertion shows the string is not fixed by
        ' that first call.
        later.ToString()
        later.HostName = "10.0.0.5"
        Assert.Contains("LINKS=tcpip(10.0.0.5);", later.ToString())
    End Sub
End Class
