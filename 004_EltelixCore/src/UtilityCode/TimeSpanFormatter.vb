Imports System.Text

Namespace UtilityCode
  Public Module TimeSpanFormatter

#Region "Timespan formatters"

    ''' <remarks>Ignores vast majority of singular/plural...</remarks>
    Public Function ToHMSText(ByVal t As TimeSpan) As String
      Dim sDelim As String = ", "
      Dim sParts(2) As String
      ' Days are not shown and every part is kept even when zero, so 1 h 0 m 5 s gives "1 hour, 0
      ' minutes, 5 seconds".
      sParts(0) = PluralText(t.Hours, t.Hours & " hour")
      sParts(1) = PluralText(t.Minutes, t.Minutes & " minute")
      sParts(2) = PluralText(t.Seconds, t.Seconds & " second")
      Return SmartJoin(sDelim, sParts)

    End Function

    ''' <summary>
    ''' szeronoun is used only for zero and only when it is given; passing "" lets SmartJoin drop
    ''' the part. Any other value but 1, including 0 and negatives, takes the plural.
    ''' </summary>
    Private Function PluralText(ByVal t As Integer, ByVal singularnoun As String, Optional ByVal szeronoun As String = Nothing, Optional ByVal pluralnoun As String = Nothing) As String
      If t = 0 AndAlso Not szeronoun Is Nothing Then
        Return szeronoun
      ElseIf t = 1 Then
        Return singularnoun
      ElseIf Not pluralnoun Is Nothing Then
        Return pluralnoun
      Else
        Return singularnoun & "s"
      End If
    End Function

    ''' <summary>
    ''' Nothing and empty values are skipped with no delimiter added; if all are skipped the result
    ''' is an empty string.
    ''' </summary>
    Public Function SmartJoin(ByVal Delimeter As String, ByVal ParamArray Values() As String) As String
      Dim sb As New StringBuilder(100)
      Dim needDelim As Boolean
      For Each s As String In Values
        If Not s Is Nothing AndAlso s.Length > 0 Then
          If needDelim Then sb.Append(Delimeter)
          sb.Append(s)
          needDelim = True '//Use delimeter only if something is already added (no need for leading delimeter)
        End If
      Next
      Return sb.ToString
    End Function

    ''' <summary>
    ''' Formats times smartly (ignores zero days/hours/seconds/minutes) - maps to general "x.xx seconds" format or so forth.
    ''' </summary>
    ''' <remarks>Ignores vast majority of singular/plural...</remarks>
    Public Function ToShortDHMSText(ByVal t As TimeSpan) As String
      If t.Days <> 0 OrElse t.Hours <> 0 OrElse t.Minutes <> 0 Then
        Dim sDelim As String = ", "
        Dim sParts(3) As String
        ' The "" zero noun drops zero parts, so 1 day 0 h 3 m 0 s gives "1 day, 3 minutes".
        sParts(0) = PluralText(t.Days, t.Days & " day", "")
        sParts(1) = PluralText(t.Hours, t.Hours & " hour", "")
        sParts(2) = PluralText(t.Minutes, t.Minutes & " minute", "")
        sParts(3) = PluralText(t.Seconds, t.Seconds & " second", "")
        Return SmartJoin(sDelim, sParts)
      Else
        ' Milliseconds are zero-padded to three digits, e.g. 5 s 50 ms gives "5.050 seconds".
        Return t.Seconds & "." & t.Milliseconds.ToString("000") & " seconds"
      End If
    End Function

    ''' <summary>
    ''' Format times smartly (ignores zero hours/seconds/minutes) - maps to general "x.xx seconds" format or so forth.
    ''' </summary>
    ''' <remarks>Ignores vast majority of singular/plural...</remarks>
    Public Function ToShortHMSText(ByVal t As TimeSpan) As String
      ' Days are never shown and do not count toward choosing the long form.
      If t.Hours <> 0 OrElse t.Minutes <> 0 Then
        Dim sDelim As String = ", "
        Dim sParts(2) As String
        sParts(0) = PluralText(t.Hours, t.Hours & " hour", "")
        sParts(1) = PluralText(t.Minutes, t.Minutes & " minute", "")
        sParts(2) = PluralText(t.Seconds, t.Seconds & " second", "")
        Return SmartJoin(sDelim, sParts)
      Else
        Return t.Seconds & "." & t.Milliseconds.ToString("000") & " seconds"
      End If
    End Function

    Public Function ToHMS(ByVal t As TimeSpan) As String
      ' No zero padding and no days: 1 h 5 m 3 s gives "1:5:3".
      Return t.Hours & ":" & t.Minutes & ":" & t.Seconds
    End Function

    Public Function ToShortHMS(ByVal t As TimeSpan) As String
      If t.Hours > 0 Then
        Return t.Hours & ":" & t.Minutes & ":" & t.Seconds
      Else
        Return t.Minutes & ":" & t.Seconds
      End If
    End Function


#End Region

  End Module
End Namespace
