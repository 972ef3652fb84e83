Imports System.Data
Imports System.Text
Imports Eltelix.Web.Content.Common

Module Program
    Sub Main()
        Console.WriteLine("== Zip and unzip")
        ' 2000 copies of "a" plus " gift aid" make 2009 bytes. Input this repetitive should zip to
        ' far fewer bytes.
        Dim text = Encoding.UTF8.GetBytes(New String("a"c, 2000) & " gift aid")
        Dim zipped = ZipLibrary.Zip(text)
        ' The unzipped bytes go to a file whose path is returned; the file is read twice to
        ' compare with the input, then deleted.
        Dim unzippedFile = ZipLibrary.UnZipToFile(zipped)
        Console.WriteLine("  bytes: " & text.Length & " -> " & zipped.Length & " -> unzipped to a file of " & IO.File.ReadAllBytes(unzippedFile).Length & ", equal: " & IO.File.ReadAllBytes(unzippedFile).SequenceEqual(text))
        IO.File.Delete(unzippedFile)
        ' The text has a non-ASCII character, which tests the round trip through the Base64
        ' package that ZipData returns.
        Dim package = ZipLibrary.ZipData("Spende für das Tierheim")
        Console.WriteLine("  text package (Base64, " & package.Length & " chars) unzips to: " & ZipLibrary.UnzipData(package))

        Console.WriteLine("== Compress a data set, an object and a string")
        Dim ds As New DataSet("Gifts")
        Dim gifts = ds.Tables.Add("Gift")
        gifts.Columns.Add("Donor", GetType(String))
        gifts.Columns.Add("Amount", GetType(Decimal))
        gifts.Rows.Add("Ann Lee", 25D)
        gifts.Rows.Add("Bo Chan", 120.5D)
        ' Zip path through App; the next line takes the deflate path through DSCompression on the
        ' same data set.
        Dim back = App.UncompressDataset(App.CompressDataset(ds))
        ' Rows(1) is the second row added, so this prints Bo Chan and 120.5.
        Console.WriteLine("  data set (zip): " & back.Tables("Gift").Rows.Count & " rows, second: " & back.Tables("Gift").Rows(1)("Donor") & " " & back.Tables("Gift").Rows(1)("Amount"))
        Console.WriteLine("  data set (deflate): " & DSCompression.DecompressDataSet(DSCompression.CompressDataSet(ds)).Tables(0).Rows(0)("Donor"))
        Dim pledge As New Dictionary(Of String, Integer) From {{"2024", 12}, {"2025", 18}}
        Dim pledgeBack = CType(Compression.Decompress(Compression.Compress(pledge)), Dictionary(Of String, Integer))
        Console.WriteLine("  object: 2025 -> " & pledgeBack("2025"))
        ' Each "<p>Thank you</p>" is 16 chars: 200 of them plus 199 spaces make 3399 chars.
        Dim page = String.Join(" ", Enumerable.Repeat("<p>Thank you</p>", 200))
        Dim gz = Compression.GZip(page)
        Console.WriteLine("  string: " & page.Length & " chars -> " & gz.Length & " gzip bytes -> equal after UnGZip: " & (Compression.UnGZip(gz) = page))

        Console.WriteLine("== Time zones")
        App.MAXUNIXDATE = New Date(2038, 1, 19) ' the web host sets this at start-up
        Dim utc As New Date(2024, 7, 1, 16, 30, 0)
        ' On 1 July New York is on daylight time, UTC-4, so 16:30 UTC should print as 12:30.
        Console.WriteLine("  " & utc.ToString("yyyy-MM-dd HH:mm") & " UTC in America/New_York: " & App.ConvertUTCToTimeZoneTime(utc, "America/New_York").ToString("yyyy-MM-dd HH:mm"))
        ' Kolkata is UTC+5:30, so 09:00 local should come back as 03:30 UTC.
        Console.WriteLine("  09:00 in Asia/Kolkata as UTC: " & App.ConvertTimeZoneToUTCTime(New Date(2024, 7, 1, 9, 0, 0), "Asia/Kolkata").ToString("HH:mm"))
        Console.WriteLine("  display name: " & App.GetTimeZoneDisplayName("Asia/Kolkata"))
        ' For this id the display-name lookup hands back the id unchanged, while the conversion
        ' below throws ArgumentException.
        Console.WriteLine("  unknown zone display name stays: " & App.GetTimeZoneDisplayName("Mars/Olympus"))
        Try
            App.ConvertUTCToTimeZoneTime(utc, "Mars/Olympus")
        Catch ex As ArgumentException
            ' Only the first line of the exception message is printed, split at the line feed.
            Console.WriteLine("  unknown zone refused: " & ex.Message.Split(ChrW(10))(0))
        End Try

        Console.WriteLine("== Regex checks")
        ' Each tuple holds a label, the input and the check's result. All checks run while the
        ' array is built, before the loop prints anything.
        For Each check In {Tuple.Create("email", "ann.lee@example.org", RegularExpressions.ValidEmail("ann.lee@example.org")),
                           Tuple.Create("email", "ann.lee@", RegularExpressions.ValidEmail("ann.lee@")),
                           Tuple.Create("URL", "https://example.org/give", RegularExpressions.ValidURL("https://example.org/give")),
                           Tuple.Create("IP", "127.0.0.1", RegularExpressions.ValidIP("127.0.0.1")),
                           Tuple.Create("IP", "300.1.1.1", RegularExpressions.ValidIP("300.1.1.1")),
                           Tuple.Create("GUID", "{6F1C2A10-0000-4000-8000-000000000001}", RegularExpressions.ValidGUID("{6F1C2A10-0000-4000-8000-000000000001}")),
                           Tuple.Create("phone", "(555) 123-4567 ext. 89", RegularExpressions.ValidPhone("(555) 123-4567 ext. 89")),
                           Tuple.Create("complex password", "Secret#2024", RegularExpressions.IsComplex("Secret#2024")),
                           Tuple.Create("complex password", "secret", RegularExpressions.IsComplex("secret"))}
            Console.WriteLine("  " & check.Item1 & " '" & check.Item2 & "': " & check.Item3)
        Next
        Console.WriteLine("  tags stripped: " & RegularExpressions.StripHTMLTags("<b>Thank</b> <i>you</i>"))

        Console.WriteLine("== Credit-card check")
        ' Spaces and hyphens are passed in as they are. The last number differs from the first
        ' only in its final digit, which makes it fail the Luhn checksum.
        For Each card In {"4111 1111 1111 1111", "3782-822463-10005", "6011000990139424", "4111111111111112"}
            Console.WriteLine("  " & card & ": " & App.GetCardNumberType(card).ToString() & ", valid: " & App.ValidateCardNumber(card))
        Next

        Console.WriteLine("== MIME encoded word")
        ' The input includes "ö", "=" and "?". All three need encoding inside an encoded word.
        Console.WriteLine("  " & App.ToUnicodeEncodedWord("Danke schön = 100%?"))
    End Sub
End Module
