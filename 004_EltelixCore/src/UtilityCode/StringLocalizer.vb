' Rewrites US-English text into the spelling and terms of the current thread's English locale, and
' fills numbered %n placeholders. BBString maps the thread's culture to a country and keeps a word
' table for it from BuildWordArray. ReplaceWords then applies each table row in order as a
' case-insensitive, case-preserving search and replace. Keys ending in "~" are markers that every
' table rewrites, so the tilde never reaches output.
Namespace UtilityCode
  Public Module StringLocalizer

    Private Enum LocaleIDs
      ENGLISH_USA = 1033
      ENGLISH_UK = 2057
      ENGLISH_IRELAND = 6153
      ENGLISH_CANADA = 4105
      ENGLISH_AUSTRALIA = 3081
      ENGLISH_NEWZEALAND = 5129
    End Enum

    Public Enum InstalledCountry
      CTY_USA = 0
      CTY_UK = 1
      CTY_CANADA = 2
      CTY_AUSTRALIA = 4
      CTY_NEWZEALAND = 5
    End Enum

    ''' <summary>
    ''' Because of ThreadStatic each thread holds its own table and country, and on a new thread the
    ''' table starts as Nothing, so the first BBString call there builds it.
    ''' </summary>
    <ThreadStatic()> Private mWordArr As String(,)
    <ThreadStatic()> Private miInstalledCountry As InstalledCountry

    Public Function BBString(ByVal sString As String) As String
      Dim lAppInstalledCountry As InstalledCountry

      If Not sString Is Nothing AndAlso sString.Length > 0 Then

        'check if we need to rebuild the array
        lAppInstalledCountry = GetInstalledCountryFromLocale()

        ' The table is cached per thread and rebuilt whenever the current thread's culture maps
        ' to a different country.
        If mWordArr Is Nothing OrElse miInstalledCountry <> lAppInstalledCountry Then
          miInstalledCountry = lAppInstalledCountry
          mWordArr = BuildWordArray(lAppInstalledCountry)
        End If

        Return ReplaceWords(sString)
      Else
        ' Nothing and empty input both return an empty string without touching the table.
        Return ""
      End If
    End Function

    ''' <summary>
    ''' The text is localized first and the placeholders are filled afterwards, so argument values
    ''' are never run through the word table.
    ''' </summary>
    Public Function BBString(ByVal sString As String, ByVal ParamArray Args() As Object) As String
      If Args IsNot Nothing AndAlso TypeOf Args Is Array Then
        Dim sb As New System.Text.StringBuilder(BBString(sString))

        ' Placeholders are replaced from the highest number down. With ten arguments, doing %1
        ' first would turn "%10" into the first argument followed by "0".
        For i As Integer = UBound(Args) To 0 Step -1
          sb = sb.Replace("%" & (i + 1), Args(i))
        Next

        Return sb.ToString
      Else
        Return BBString(sString)
      End If
    End Function

    ''' <summary>
    ''' Locales not listed reach the end without a Return, so the function yields the enum's default
    ''' 0, CTY_USA. Ireland shares the UK table.
    ''' </summary>
    Public Function GetInstalledCountryFromLocale() As InstalledCountry
      Select Case System.Threading.Thread.CurrentThread.CurrentCulture.LCID
        Case LocaleIDs.ENGLISH_USA : Return InstalledCountry.CTY_USA
        Case LocaleIDs.ENGLISH_UK, LocaleIDs.ENGLISH_IRELAND : Return InstalledCountry.CTY_UK
        Case LocaleIDs.ENGLISH_CANADA : Return InstalledCountry.CTY_CANADA
        Case LocaleIDs.ENGLISH_AUSTRALIA : Return InstalledCountry.CTY_AUSTRALIA
        Case LocaleIDs.ENGLISH_NEWZEALAND : Return InstalledCountry.CTY_NEWZEALAND
      End Select
    End Function

    ''' <summary>
    ''' Relies on mWordArr having been built by BBString. Rows are applied in table order, and each
    ''' row sees the text already rewritten by earlier rows, which is why "license~" is listed
    ''' before "license"; otherwise "license~" would become "licence~".
    ''' </summary>
    Private Function ReplaceWords(ByVal sString As String) As String
      Dim i As Integer
      Dim iLen As Integer
      Dim sb As New System.Text.StringBuilder(sString)
      Dim pos As Integer
      Dim sReplace As String
      Dim sCurrSubStr As String

      If Not sString Is Nothing AndAlso sString.Length > 0 Then
        ' Any exception ends the pass and returns the text as rewritten up to that point.
        Try
          For i = 0 To UBound(mWordArr)
            'Find all entries of mWordArr(i,0)
            pos = InStr(1, sb.ToString, mWordArr(i, 0), CompareMethod.Text)
            ' InStr positions are 1-based, and the loop ends when no further match is found and
            ' InStr returns 0.
            Do Until pos <= 0
              ' The matched span has the key's length because the text compare only ignores case.
              iLen = mWordArr(i, 0).Length
              sCurrSubStr = Mid(sb.ToString, pos, iLen)

              'Maintain the case of the original string
              If Char.IsUpper(sCurrSubStr.Chars(0)) Then
                ' Two leading capitals are treated as all caps, so "COLOR" becomes "COLOUR" and
                ' "GL~" becomes "NL" in the UK table. One leading capital title-cases every word,
                ' so "Zip code" becomes "Post Code". Chars(1) is in range because every key has at
                ' least three characters.
                If Char.IsUpper(sCurrSubStr.Chars(1)) Then
                  sReplace = mWordArr(i, 1).ToUpper
                Else
                  'example: George Orwell, Fiscal
                  sReplace = System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ToTitleCase(mWordArr(i, 1))
                End If
              Else
                sReplace = mWordArr(i, 1)
              End If
              ' pos - 1 converts the 1-based InStr position to the 0-based StringBuilder index.
              sb = sb.Remove(pos - 1, iLen).Insert(pos - 1, sReplace, 1)
              ' Searching resumes just past the inserted replacement, so a replacement that
              ' contains its own key, such as "barcode", is not matched again. In "Color color"
              ' the first hit at 1 becomes "Colour", and the search restarts at 7 and finds the
              ' second word at 8.
              pos = InStr(pos + Len(mWordArr(i, 1)), sb.ToString, mWordArr(i, 0), CompareMethod.Text)
            Loop
          Next
        Catch ex As Exception
          'do nothing
        End Try
      End If
      Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds fresh arrays on every call and returns only the one for the given country. US and any
    ''' other value get the marker-only table.
    ''' </summary>
    Private Function BuildWordArray(ByVal lInstalledCountry As InstalledCountry) As String(,)
      Dim sUKOnlyWordArray(,) As String = { _
       {"organization", "organisation"}, _
       {"honor", "honour"}, _
       {"favorite", "favourite"}, _
       {"check~", "cheque"}, _
       {"authorize", "authorise"}, _
       {"color", "colour"}, _
       {"pledge~", "pledge/covenant"}, _
       {"organize", "organise"}, _
       {"installment", "instalment"}, _
       {"license~", "licence"}, _
       {"license", "licence"}, _
       {"customize", "customise"}, _
       {"authorization", "authorisation"}, _
       {"standardize", "standardise"}, _
       {"capitalize", "capitalise"}, _
       {"last name", "surname"}, _
       {"customization", "customisation"}, _
       {"fiscal~", "financial"}, _
       {"summarize", "summarise"}, _
       {"center", "centre"}, _
       {"initialize", "initialise"}, _
       {"initialization", "initialisation"}, _
       {"solicitor", "canvasser"}, _
       {"synchronize", "synchronise"}, _
       {"synchronized", "synchronised"}, _
       {"synchronizing", "synchronising"}, _
       {"expiration", "expiry"}, _
       {"MailCenter", "MailCentre"}, _
       {"barcode", "barcode"}, _
       {"program~", "programme"}, _
       {"GL~", "NL"}, _
       {"zip code", "post code"}, _
       {"analyze", "analyse"}, _
       {"area code", "dialling code"}, _
       {"alphabetize", "alphabetise"}, _
       {"behavior", "behaviour"}}

      Dim sAustralian(,) As String = { _
       {"organization", "organisation"}, _
       {"honor", "honour"}, _
       {"favorite", "favourite"}, _
       {"check~", "cheque"}, _
       {"authorize", "authorise"}, _
       {"color", "colour"}, _
       {"pledge~", "pledge/covenant"}, _
       {"organize", "organise"}, _
       {"installment", "instalment"}, _
       {"license~", "licence"}, _
       {"license", "licence"}, _
       {"customize", "customise"}, _
       {"authorization", "authorisation"}, _
       {"standardize", "standardise"}, _
       {"capitalize", "capitalise"}, _
       {"last name", "surname"}, _
       {"customization", "customisation"}, _
       {"fiscal~", "financial"}, _
       {"summarize", "summarise"}, _
       {"center", "centre"}, _
       {"initialize", "initialise"}, _
       {"initialization", "initialisation"}, _
       {"GL~", "GL"}, _
       {"zip code", "postcode"}, _
       {"analyze", "analyse"}, _
       {"program~", "program"}, _
       {"American", "Australian"}, _
       {"alphabetize", "alphabetise"}, _
       {"behavior", "behaviour"}, _
       {"synchronize", "synchronise"}, _
       {"synchronized", "synchronised"}, _
       {"synchronizing", "synchronising"}}

      Dim sNewZealander(,) As String = { _
       {"organization", "organisation"}, _
       {"honor", "honour"}, _
       {"favorite", "favourite"}, _
       {"check~", "cheque"}, _
       {"authorize", "authorise"}, _
       {"color", "colour"}, _
       {"pledge~", "pledge/covenant"}, _
       {"organize", "organise"}, _
       {"installment", "instalment"}, _
       {"license~", "licence"}, _
       {"license", "licence"}, _
       {"customize", "customise"}, _
       {"authorization", "authorisation"}, _
       {"standardize", "standardise"}, _
       {"capitalize", "capitalise"}, _
       {"last name", "surname"}, _
       {"customization", "customisation"}, _
       {"fiscal~", "financial"}, _
       {"summarize", "summarise"}, _
       {"center", "centre"}, _
       {"initialize", "initialise"}, _
       {"initialization", "initialisation"}, _
       {"GL~", "GL"}, _
       {"zip code", "post code"}, _
       {"analyze", "analyse"}, _
       {"program~", "program"}, _
       {"American", "New Zealander"}, _
       {"alphabetize", "alphabetise"}, _
       {"synchronize", "synchronise"}, _
       {"synchronized", "synchronised"}, _
       {"synchronizing", "synchronising"}}

      ' The Canadian table has no unmarked "license" row, so only text written as "license~"
      ' becomes "licence".
      Dim sCanadian(,) As String = { _
       {"honor", "honour"}, _
       {"favorite", "favourite"}, _
       {"check~", "cheque"}, _
       {"color", "colour"}, _
       {"installment", "instalment"}, _
       {"license~", "licence"}, _
       {"barcode", "barcode"}, _
       {"pledge~", "pledge"}, _
       {"program~", "program"}, _
       {"GL~", "GL"}, _
       {"fiscal~", "fiscal"}, _
       {"center", "centre"}, _
       {"American", "Canadian"}}

      ' The default table only strips the "~" markers and leaves US wording unchanged.
      Dim sAllWords(,) As String = { _
                                   {"check~", "check"}, _
                                   {"pledge~", "pledge"}, _
                                   {"program~", "program"}, _
                                   {"license~", "license"}, _
                                   {"GL~", "GL"}, _
                                   {"fiscal~", "fiscal"}}

      Select Case lInstalledCountry
        Case InstalledCountry.CTY_UK
          Return sUKOnlyWordArray

        Case InstalledCountry.CTY_AUSTRALIA
          Return sAustralian

        Case InstalledCountry.CTY_NEWZEALAND
          Return sNewZealander

        Case InstalledCountry.CTY_CANADA
          Return sCanadian

        Case Else
          Return sAllWords
      End Select
    End Function
  End Module
End Namespace
