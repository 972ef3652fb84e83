Imports System.Globalization
Imports System.Text.RegularExpressions

Imports System.Configuration
Imports System.Text

Imports TZ4Net

Public Class App

    Public Enum StringEncoding
        ASCII7bit = 0
        Unicode
    End Enum

    ''' <summary>
    ''' UBoundDate clamps to this value, so it must be set before any time zone conversion. At
    ''' its default, Date.MinValue, every later date would be clamped to that minimum.
    ''' </summary>
    Public Shared MAXUNIXDATE As DateTime

    <Obsolete("Use of this function has been replaced by the *AppSettings.vb class(es) in ContentManagement.Platform.Core.  Create a new property in the appropriate class and reference it where needed.")> _
    Shared Function GetAppSetting(ByVal settingName As String, Optional ByVal defaultValue As String = "") As String
        Dim retString As String = ""
        ' The default is used only when the key is absent. A key present with an empty value
        ' returns "", not the default.
        If Not defaultValue Is Nothing Then retString = defaultValue & ""

        Dim value As String = ConfigurationManager.AppSettings(settingName)

        If Not value Is Nothing Then
            retString = value & ""
        End If
        Return retString
    End Function

    <Obsolete("Use of this function has been replaced by the *AppSettings.vb class(es) in ContentManagement.Platform.Core.  Create a new property in the appropriate class and reference it where needed.")> _
    Shared Function GetBooleanAppSetting(ByVal settingName As String, Optional ByVal defaultValue As Boolean = False) As Boolean

        ' This is a case-insensitive match on "true" only, so "1" or "yes" gives False. A
        ' missing key compares the default's ToString, "True" or "False".
        If String.Compare(GetAppSetting(settingName, defaultValue.ToString()), "true", True, CultureInfo.InvariantCulture) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function UncompressDataset(ByVal b() As Byte) As DataSet
        Dim ds As DataSet = Nothing

        ds = CType(ZipLibrary.UnZip(b), DataSet)
        Return ds
    End Function
    Public Shared Function CompressDataset(ByVal ds As DataSet) As Byte()
        Dim b() As Byte

        b = ZipLibrary.Zip(ds)
        Return b
    End Function

    '*********************************************************************************
    ' This function reads the date time off the webserver.  It should ONLY be needed to be used for
    ' cache expiration purposes.  Usage of the date in this function is not recommended
    ' to ensure a long lasting scalable app.  Use GetUTCDate for all dates
    '*********************************************************************************
    Public Shared Function GetWebServerDate_Limited_Use() As DateTime
        Return DateTime.Now
    End Function

    '*********************************************************************************
    ' Returns the current date/time relative to the UTC, 
    ' based on the current date/time.
    '*********************************************************************************
    Public Shared Function GetUTCDate() As DateTime
        Return DateTime.UtcNow
    End Function

    Public Shared Function GetTimeZoneDisplayName(ByVal sTimeZone As String) As String
        Dim retString As String = String.Empty
        Dim otz As OlsonTimeZone
        Try
            ' For an unknown or null zone name the exception is swallowed, and the name is
            ' returned unchanged at the Else branch.
            otz = OlsonTimeZone.GetTimeZone(sTimeZone)
        Catch ex As Exception
            otz = Nothing
        End Try
        If Not otz Is Nothing Then
            Try
                ' Daylight saving is judged at the current UTC instant, so the label can
                ' change with the season for the same zone.
                If otz.IsDaylightSavingTime(App.GetUTCDate) Then
                    retString = otz.DaylightName
                Else
                    retString = otz.StandardName
                End If
            Catch ex As ArgumentOutOfRangeException
                retString = otz.StandardName
            End Try

            ' TimeSpan parts share the offset's sign, so negative minutes are negated for
            ' display. For example, +5:30 gives " GMT+5:30", -3:30 gives " GMT-3:30", and a
            ' whole-hour offset gives ":00". A zero-hour offset adds no suffix.
            If otz.RawUtcOffset.Hours > 0 Then
                retString = retString & " GMT+" & otz.RawUtcOffset.Hours & If(otz.RawUtcOffset.Minutes <= 0, ":00", ":" & otz.RawUtcOffset.Minutes)
            ElseIf otz.RawUtcOffset.Hours < 0 Then
                retString = retString & " GMT" & otz.RawUtcOffset.Hours & If(otz.RawUtcOffset.Minutes >= 0, ":00", ":" & -otz.RawUtcOffset.Minutes)
            Else
                'no sign needed...
            End If
        Else
            Return sTimeZone
        End If
        Return retString
    End Function

    Private Shared Function UBoundDate(ByVal d As Date) As Date
        If d > MAXUNIXDATE Then
            '*****************************************
            'never allow a date to be past 2038
            'because TimeZone.ToLocalTime will blow chunks
            '*****************************************
            Return MAXUNIXDATE
        Else
            Return d
        End If
    End Function


    '*********************************************************************************
    ' This function takes a UTC Date and a time zone and returns the DateTime
    ' for that time zone, considering the time zone's rules for adjusting the UTC time.  
    ' Is Daylight Saving Time is used, it will be considered in making the conversion
    '*********************************************************************************
    Public Shared Function ConvertUTCToTimeZoneTime(ByVal d As DateTime, ByVal sTimeZone As String) As DateTime

        Dim timeZone As OlsonTimeZone = OlsonTimeZone.GetTimeZone(sTimeZone)
        ' Dates after MAXUNIXDATE convert as MAXUNIXDATE. The millisecond component of d is
        ' then added to the converted result.
        Dim localEventTime As DateTime = timeZone.ToLocalTime(UBoundDate(d))
        Return localEventTime.AddMilliseconds(d.Millisecond)

    End Function

    '*********************************************************************************
    ' Convert from the "local" timezone time to UTC
    '*********************************************************************************
    Public Shared Function ConvertTimeZoneToUTCTime(ByVal d As DateTime, ByVal sTimeZone As String) As DateTime
        Dim timeZone As OlsonTimeZone = OlsonTimeZone.GetTimeZone(sTimeZone)

        Try
            Dim utcDateTime As DateTime = timeZone.ToUniversalTime(UBoundDate(d))
            Return utcDateTime.AddMilliseconds(d.Millisecond)
        Catch ex As ArgumentOutOfRangeException
            'problem with time zone mapping (i.e. SE Asia Standard Time) 
            'was fixed by upgrading TZ4Net library downloaded from sourceforge
            'this is similar to reported problem in Lotus Notes world
            'http://www-1.ibm.com/support/docview.wss?rs=477&uid=swg21214400
            Return d.ToUniversalTime().AddMilliseconds(d.Millisecond)
        End Try
    End Function

    Public Shared Function TZ4Net_GetDaylightChanges(ByVal sTimeZone As String, ByVal iYear As Integer) As DaylightTime
        Dim timeZone As OlsonTimeZone = OlsonTimeZone.GetTimeZone(sTimeZone)
        Return timeZone.GetDaylightChanges(iYear)
    End Function

    Public Shared Function TZ4Net_GetRawUtcOffSet(ByVal sTimeZone As String) As TimeSpan
        Dim timeZone As OlsonTimeZone = OlsonTimeZone.GetTimeZone(sTimeZone)
        Return timeZone.RawUtcOffset
    End Function

    Public Shared Function TZ4Net_GetAllTimeChanges(ByVal sTimeZone As String) As DaylightTime()
        Dim timeZone As OlsonTimeZone = OlsonTimeZone.GetTimeZone(sTimeZone)
        Return timeZone.AllTimeChanges
    End Function

    Public Shared Function DetermineStringEncoding(ByVal s As String) As App.StringEncoding
        Dim retVal As App.StringEncoding = StringEncoding.ASCII7bit
        ' Encoding.ASCII replaces each char above 0x7F with "?", so the round trip differs
        ' from s exactly when s holds a non-ASCII char.
        Dim sAscii As String = System.Text.Encoding.ASCII.GetString(System.Text.Encoding.ASCII.GetBytes(s))
        If s = sAscii Then
            retVal = StringEncoding.ASCII7bit
        Else
            retVal = StringEncoding.Unicode
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Builds a MIME Q-encoded word. Space becomes "_", and "=", "?" and "_" become hex escapes
    ''' so they are not read as syntax. Non-ASCII chars become their UTF-8 bytes. For example,
    ''' "a b=é" gives "=?UTF-8?Q?a_b=3D=C3=A9?=".
    ''' </summary>
    Public Shared Function ToUnicodeEncodedWord(ByVal s As String) As String
        Dim separators() As Char = s.ToCharArray
        Dim i As Char
        Dim builder As New System.Text.StringBuilder()
        For Each i In separators
            Select Case i
                Case " "c 'literal underscore because "Represents a space"
                    builder.Append("_")
                Case "="c 'following are control chars
                    builder.Append("=3D")
                Case "?"c
                    builder.Append("=3F")
                Case "_"c
                    builder.Append("=5F")
                Case Else
                    ' Chars are tested one at a time, so each char's UTF-8 bytes are escaped
                    ' on their own.
                    If App.DetermineStringEncoding(i.ToString) = StringEncoding.ASCII7bit Then
                        builder.Append(i)
                    Else
                        Dim bUTF8() As Byte = System.Text.Encoding.UTF8.GetBytes(CStr(i))
                        For Each b As Byte In bUTF8
                            builder.Append("=" & Hex(b).PadLeft(2, "0"c))
                        Next
                    End If
            End Select
        Next
        'return each unicode character as 2-3 hex characters
        Return "=?UTF-8?Q?" & builder.ToString & "?="
    End Function

    Public Shared Function LogFileName(ByVal baseName As String) As String
        Dim cs As String
        Dim csb As SqlClient.SqlConnectionStringBuilder
        Dim retString As String

        ' For baseName "My App" and catalog "Content DB" the result has the form
        ' "MyApp_contentdb_yyyyMMdd.log". LCase lowercases the catalog, and the web server's
        ' local date sets when a new file starts.
        baseName = baseName.Replace(" ", "")
        cs = LCase(GetAppSetting("ConnectionString", ""))
        If Len(cs) > 0 Then
            csb = New SqlClient.SqlConnectionStringBuilder(cs)
            baseName = String.Format(CultureInfo.InvariantCulture, "{0}_{1}", baseName, csb.InitialCatalog.Replace(" ", ""))
        End If
        retString = String.Format(CultureInfo.InvariantCulture, "{0}_{1}.log", baseName, GetWebServerDate_Limited_Use.ToString("yyyyMMdd", CultureInfo.InvariantCulture))
        Return retString
    End Function

    ''' <summary>
    ''' Flags allows a combined value such as SwitchSolo Or Visa (258). That value equals
    ''' neither type alone, so the typed ValidateCardNumber overload returns False for it.
    ''' </summary>
    <FlagsAttribute()> _
    Enum CreditCardType
        Unknown = -1
        MasterCard = 1
        Visa = 2
        AmericanExpress = 4
        Discover = 8
        JCB = 16
        DinersClub = 32
        CarteBlanche = 64
        EnRoute = 128
        SwitchSolo = 256
    End Enum

    Private Shared Function ValidateCardNumberLuhnsFormula(ByVal sCardNumber As String) As Boolean
        Dim retVal As Boolean = False

        Dim nMutiplier As Integer = 1
        Dim nProduct As Integer = 0
        Dim nTotal As Integer = 0
        ' Starting from the rightmost digit, every second digit is doubled, with 9 subtracted
        ' when the result is over 9. For example, "79927398713" sums to 70 and passes. An
        ' empty string sums to 0 and passes too, but then matches no length below.
        For i As Integer = Len(sCardNumber) - 1 To 0 Step -1
            nProduct = CInt(Val(sCardNumber.Substring(i, 1)) * nMutiplier)
            If nMutiplier = 1 Then
                nMutiplier = 2
            Else
                nMutiplier = 1
            End If
            If nProduct > 9 Then
                nProduct = nProduct - 9
            End If
            nTotal = nTotal + nProduct
        Next
        retVal = nTotal Mod 10 = 0

        Return retVal
    End Function

    Public Shared Function ValidateCardNumber(ByVal sCardNumber As String) As Boolean
        Return Not (GetCardNumberType(sCardNumber) = CreditCardType.Unknown)

    End Function

    Public Shared Function ValidateCardNumber(ByVal sCardNumber As String, ByVal ccType As CreditCardType) As Boolean
        Return (GetCardNumberType(sCardNumber) = ccType)
    End Function

    '*****************************************************
    ' * Returns the type of a credit card based on number
    ' * This function uses a modified version of MasterCard Card Validation
    ' * It does not fully implement it's validation specs, merely the 'well-known'
    ' * characteristics of card formats.
    ' ****************************************************

    Public Shared Function GetCardNumberType(ByVal sCardNumber As String) As CreditCardType
        ' Regex.Replace throws ArgumentNullException on a null number. Stripping non-digits
        ' means the length checks and Luhn test see only digits.
        Dim retType As CreditCardType = CreditCardType.Unknown
        '' Remove any seperators/spaces from Card Number
        sCardNumber = Regex.Replace(sCardNumber, "[^0-9]", "")
        '' Length of Number
        '' We need to do this as we need to validate based on
        '' Number Length, Start Digits AND do a Luhn Check(below)
        Dim nCardLength As Integer = sCardNumber.Length
        'only bother to check anything if the numbers pass the Luhns formula
        If ValidateCardNumberLuhnsFormula(sCardNumber) Then
            ' Branches are tried in order and the first match wins. So 6759 at 16 or 18 digits
            ' is caught by the first Solo branch, and 6304 reaches the Unknown branch only at
            ' 17 or 19 digits.
            If (nCardLength = 14) AndAlso Regex.IsMatch(sCardNumber, "^36") Then
                retType = CreditCardType.DinersClub
            ElseIf (nCardLength = 16) AndAlso Regex.IsMatch(sCardNumber, "^55") Then
                retType = CreditCardType.DinersClub
            ElseIf (nCardLength = 14) AndAlso Regex.IsMatch(sCardNumber, "^3(00|01|02|03|04|05)") Then
                retType = CreditCardType.CarteBlanche
            ElseIf (nCardLength = 15) AndAlso Regex.IsMatch(sCardNumber, "^(34|37)") Then
                retType = CreditCardType.AmericanExpress
            ElseIf (nCardLength = 15) AndAlso Regex.IsMatch(sCardNumber, "^(1800|2131)") Then
                retType = CreditCardType.JCB
            ElseIf (nCardLength = 16) AndAlso Regex.IsMatch(sCardNumber, "^35") Then
                '' PROBLEM : They use ranges and greater range of numbers now  '  ' JCB is now anything starting with 35
                retType = CreditCardType.JCB
            ElseIf (nCardLength = 16) AndAlso Regex.IsMatch(sCardNumber, "^(65|6011)") Then
                retType = CreditCardType.Discover
            ElseIf (nCardLength = 16) AndAlso Regex.IsMatch(sCardNumber, "^(51|52|53|54|55)") Then
                '' Please Note : I beleive MasterCard wil be expanding the number of digits
                ''  in the start range soon(whihc this exp does not allow for)
                retType = CreditCardType.MasterCard
                ' Not comprehensive, adds all cards with 16,18 lengths starting 5020,5038,6304,6759
            ElseIf ((nCardLength = 16) OrElse (nCardLength = 18)) AndAlso Regex.IsMatch(sCardNumber, "^(5020|5038|6304|6759)") Then
                '' Solo includes 4903|4905|4911|4936|564182|633110
                ''  as well as 6333 and 6759
                retType = CreditCardType.SwitchSolo
                ' Not comprehensive, Adds all cards with 16,18,19 lengths and starting 6334 and 6767
            ElseIf ((nCardLength = 16) OrElse (nCardLength = 18) OrElse (nCardLength = 19)) AndAlso Regex.IsMatch(sCardNumber, "^(6334|6767)") Then
                retType = CreditCardType.SwitchSolo
                ' Not comprehensive, Adds all cards with 16,18,19 lengths and starting 4903,4905,4911,4936,564182,633110,6333,6759
            ElseIf ((nCardLength = 16) OrElse (nCardLength = 18) OrElse (nCardLength = 19)) AndAlso _
            Regex.IsMatch(sCardNumber, "^(4903|4905|4911|4936|564182|633110|6333|6759)") Then
                retType = CreditCardType.SwitchSolo
                '' Though I do NOT recommend that people actually do this,
                '' the following allows people to incorrectly specify a Solo card as a Visa card
                '' and get away with it
                If (nCardLength = 16) AndAlso Regex.IsMatch(sCardNumber, "^4") Then
                    retType = retType Or CreditCardType.Visa
                End If
                ' Finally, all 16-digit cards starting with 4 are visa
                ' Unless it is a Solo card (handled above)
            ElseIf (nCardLength = 16) AndAlso Regex.IsMatch(sCardNumber, "^(417500|4917|4913|4508|4844)") Then
                retType = CreditCardType.Visa
            ElseIf ((nCardLength = 13) OrElse (nCardLength = 16)) AndAlso Regex.IsMatch(sCardNumber, "^4") Then
                retType = CreditCardType.Visa
            ElseIf ((nCardLength >= 16) AndAlso (nCardLength <= 19)) AndAlso Regex.IsMatch(sCardNumber, "^622") Then
                retType = CreditCardType.Unknown ' 622[12369] Is not a unique Discover card, but one Of over 320 unique "Secured Credit Card" Cards
            ElseIf ((nCardLength >= 16) AndAlso (nCardLength <= 19)) AndAlso Regex.IsMatch(sCardNumber, "^(6304|6706|6771|6709)") Then
                retType = CreditCardType.Unknown ' Not distinguishable from other switch/solo/maestro cards, so must them out of Luhn test
            End If
        End If
        Return retType
    End Function

    ''' <summary>
    ''' Minimizes a string for using in xpath queries, taking into account
    ''' the special usage of quotes in xpath.
    ''' </summary>
    ''' <example>
    ''' this function will convert:
    ''' This Text Has "Lots of" Quotes
    ''' to
    ''' 'This Text Has "Lots of" Quotes'
    ''' 
    ''' and 
    ''' This Text Has "Lots of" Quotes &amp; 'single quotes'
    ''' to 
    ''' concat('This Text Has "Lots of" Quotes &amp; ',"'",'single quotes',"'",'')
    ''' </example>
    ''' <param name="xpathQueryString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GenerateSafeXPathQuery(ByVal xpathQueryString As String) As String

        ' A null input becomes the empty XPath literal ''.
        If xpathQueryString Is Nothing Then
            Return "''"
        End If


        'get the index of the first single quote
        Dim index As Integer = xpathQueryString.IndexOf("'"c)

        If index < 0 Then
            'no single quote in the string.
            'we can simply surround the string
            'with single-quotes (').
            Return String.Format("'{0}'", xpathQueryString)
        End If


        'get the index of the first double quote
        index = xpathQueryString.IndexOf(""""c)

        ' The string holds single quotes but no double quotes. For example, It's becomes
        ' "It's".
        If index < 0 Then
            'no double quote in the string.
            'we can simply surround the string
            'with double-quotes (").
            Return String.Format("""{0}""", xpathQueryString)
        End If


        'the string has both double and single quotes
        'we have to use the xpath concat function

        'split the xpath query string using single quotes
        Dim xpBuilder As StringBuilder
        ' Split keeps empty pieces, so a leading or trailing quote yields '' parts, as in the
        ' example's closing ,''). For example, a'b"c becomes concat('a',"'",'b"c').
        Dim splits As String() = xpathQueryString.Split("'"c)
        xpBuilder = New StringBuilder
        xpBuilder.Append("concat(")

        Dim first As Boolean = True
        For Each s As String In splits
            If first Then
                first = False
            Else
                'this was a single-quote, add double quotes
                xpBuilder.Append(",""'"",")
            End If
            ' No piece contains a single quote, so wrapping it in single quotes is valid even
            ' when it holds double quotes.
            xpBuilder.AppendFormat("'{0}'", s)
        Next
        xpBuilder.Append(")")

        Return xpBuilder.ToString
    End Function
End Class
