' Stand-in for TZ4Net (the Olson time-zone library), which no registry serves.
' OlsonTimeZone keeps only the members 008 calls and does the work over System.TimeZoneInfo,
' which reads the system's zoneinfo database under Mono.
Imports System.Globalization

Namespace TZ4Net
    Public Class OlsonTimeZone
        Private ReadOnly _zone As TimeZoneInfo

        Private Sub New(zone As TimeZoneInfo)
            _zone = zone
        End Sub

        ''' <summary>The zone of that Olson name; an unknown name throws ArgumentException.</summary>
        Public Shared Function GetTimeZone(name As String) As OlsonTimeZone
            If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException(NameOf(name))
            Try
                Return New OlsonTimeZone(TimeZoneInfo.FindSystemTimeZoneById(name))
            Catch ex As TimeZoneNotFoundException
                Throw New ArgumentException("Unknown time zone: " & name, NameOf(name), ex)
            End Try
        End Function

        Public ReadOnly Property StandardName As String
            Get
                Return _zone.StandardName
            End Get
        End Property

        Public ReadOnly Property DaylightName As String
            Get
                Return _zone.DaylightName
            End Get
        End Property

        Public ReadOnly Property RawUtcOffset As TimeSpan
            Get
                Return _zone.BaseUtcOffset
            End Get
        End Property

        ''' <summary>Whether the UTC instant falls in daylight time in this zone.</summary>
        Public Function IsDaylightSavingTime(utc As DateTime) As Boolean
            Return _zone.IsDaylightSavingTime(DateTime.SpecifyKind(utc, DateTimeKind.Utc))
        End Function

        Public Function ToLocalTime(utc As DateTime) As DateTime
            Return DateTime.SpecifyKind(TimeZoneInfo.ConvertTimeFromUtc(DateTime.SpecifyKind(utc, DateTimeKind.Unspecified), _zone), DateTimeKind.Unspecified)
        End Function

        Public Function ToUniversalTime(local As DateTime) As DateTime
            Return TimeZoneInfo.ConvertTimeToUtc(DateTime.SpecifyKind(local, DateTimeKind.Unspecified), _zone)
        End Function

        ''' <summary>Start, end (local standard time) and delta of daylight time in that year.</summary>
        Public Function GetDaylightChanges(year As Integer) As DaylightTime
            For Each rule In _zone.GetAdjustmentRules()
                If rule.DateStart.Year <= year AndAlso rule.DateEnd.Year >= year AndAlso rule.DaylightDelta <> TimeSpan.Zero Then
                    Return New DaylightTime(TransitionDate(rule.DaylightTransitionStart, year), TransitionDate(rule.DaylightTransitionEnd, year), rule.DaylightDelta)
                End If
            Next
            Return New DaylightTime(DateTime.MinValue, DateTime.MinValue, TimeSpan.Zero)
        End Function

        ''' <summary>The daylight changes of every year that the zone's rules cover, up to 2037.</summary>
        Public ReadOnly Property AllTimeChanges As DaylightTime()
            Get
                Dim changes As New List(Of DaylightTime)
                For Each rule In _zone.GetAdjustmentRules()
                    If rule.DaylightDelta = TimeSpan.Zero Then Continue For
                    For y = Math.Max(rule.DateStart.Year, 1900) To Math.Min(rule.DateEnd.Year, 2037)
                        changes.Add(New DaylightTime(TransitionDate(rule.DaylightTransitionStart, y), TransitionDate(rule.DaylightTransitionEnd, y), rule.DaylightDelta))
                    Next
                Next
                Return changes.ToArray()
            End Get
        End Property

        Private Shared Function TransitionDate(t As TimeZoneInfo.TransitionTime, year As Integer) As DateTime
            Dim time = t.TimeOfDay.TimeOfDay
            If t.IsFixedDateRule Then Return New DateTime(year, t.Month, Math.Min(t.Day, DateTime.DaysInMonth(year, t.Month))).Add(time)
            Dim first As New DateTime(year, t.Month, 1)
            Dim day = first.AddDays((CInt(t.DayOfWeek) - CInt(first.DayOfWeek) + 7) Mod 7).AddDays(7 * (t.Week - 1))
            If day.Month <> t.Month Then day = day.AddDays(-7)
            Return day.Add(time)
        End Function
    End Class
End Namespace
