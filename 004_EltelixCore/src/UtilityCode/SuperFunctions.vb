Namespace UtilityCode
  Public Module SuperFunctions

    ''' <summary>
    ''' True only when IsNumeric accepts the text after stripping, it has no exponent, any group
    ''' separators sit in valid places and, if asked, the value is in range.
    ''' </summary>
    Public Function IsNumericSpecial(ByVal sFld As String, Optional ByVal bCheckMinMax As Boolean = False, Optional ByVal bIsCurrency As Boolean = False) As Boolean

      Dim bDP, bThouSep, IsNum As Boolean
      Dim DblNum As Double
      Dim i As Integer
      Dim iThous As Long
      Dim sChar, sDP, sThou, sTxt As String

      '//Fix for currency fields displaying with locale settings, but being saved in database as non-locale settings (i.e. decimal instead of comma and comma instead of decimal
      sTxt = sFld
      ' Currency strips group separators and the symbol and rewrites accounting negatives before the
      ' checks below; numbers keep their group separators until their placement has been checked.
      If bIsCurrency Then
        sDP = System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator
        sThou = System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyGroupSeparator
        sTxt = ConvertNegative(sTxt)
      Else
        sDP = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        sThou = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
      End If

      '//Here is where we replace non-standard characters with what works for this local and then process

      IsNum = IsNumeric(sTxt)
      If IsNum Then
        sTxt = UCase(sTxt)
        ' Upper-casing first means a lowercase e or d also fails, so forms such as 1E5 are refused
        ' although IsNumeric accepts them.
        IsNum = (InStr(sTxt, "E") = 0 And InStr(sTxt, "D") = 0) '//no scientific notation  

        If IsNum Then
          bDP = (InStr(sTxt, sDP) > 0)

          'leading characters (sign, $) are dealt with in the default case	
          'look for any invalid characters

          For i = Len(sTxt) To 1 Step -1
            sChar = Mid(sTxt, i, 1)

            If sChar = sThou Then
              If bDP And Not bThouSep Then
                IsNum = False
              ElseIf (iThous Mod 3 <> 0) Or iThous = 0 Then
                IsNum = False
              ElseIf i = Len(sTxt) Then
                IsNum = False
              End If
            ElseIf sChar = sDP Then
              bThouSep = True
            ElseIf IsNumeric(sChar) Then
              If (bDP And bThouSep) Or Not bDP Then
                iThous = iThous + 1
              End If
            End If

            If Not IsNum Then Exit For
          Next i
          If Not bIsCurrency Then sTxt = RemoveNumericFormatting(sTxt)

        End If


        'check numeric range only if requested
        If IsNum Then
          If bCheckMinMax Then
            'This is a double, so make sure the numbers would 'fit'
            Try
              ' If this conversion throws, DblNum keeps 0, which lies within both ranges below.
              DblNum = sTxt
            Catch ex As Exception
              'Likely not enough digits... 
            End Try
            If bIsCurrency Then
              IsNum = (DblNum >= -10000000000.0 And DblNum <= 10000000000.0)
            Else
              ' These bounds are the Long limits expressed as Double.
              IsNum = (DblNum >= -9223372036854775808.0 And DblNum <= 9223372036854775807)
            End If
          End If
        End If
      End If

      IsNumericSpecial = IsNum


    End Function

    Public Function RemoveCurrency(ByVal sText As String) As String

      ' Empty or Nothing input returns Nothing.
      If Len(sText) > 0 Then

        Return Replace( _
           Replace(sText, _
                  System.Globalization.NumberFormatInfo.CurrentInfo.CurrencySymbol, _
                  "", 1, -1, CompareMethod.Text), _
          System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyGroupSeparator, _
          "")

      End If

    End Function

    Public Function RemoveNumericFormatting(ByVal sText As String) As String
      If Len(sText) > 0 Then
        Return Replace(sText, System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")
      End If
    End Function

    Public Function ConvertNegative(ByVal Text As String) As String

      Dim sText As String          'working copy of Text
      Dim iLen As Integer          'length of Text

      sText = Trim(Text)
      sText = RemoveCurrency(sText)
      iLen = Len(sText)

      ' Accounting negatives become a leading minus: "(12.50)" and "12.50CR" both give "-12.50".
      If iLen > 0 Then
        If Left(sText, 1) = "(" And Right(sText, 1) = ")" Then
          Mid(sText, iLen, 1) = " "
          Mid(sText, 1, 1) = "-"
          sText = Trim(sText)
        ElseIf Right(sText, 2) = "CR" Then
          Mid(sText, iLen - 1, 2) = "  "      'FYI -- these are 2 spaces
          sText = "-" & Trim(sText)
        End If
      End If

      ' If the result is not numeric, the original comes back untrimmed and with its currency
      ' symbol.
      If IsNumeric(sText) Then
        ConvertNegative = sText
      Else
        ConvertNegative = Text
      End If

    End Function

  End Module
End Namespace
