Imports RalsaTec

''' <summary>A background service of the site: each time its schedule comes due it counts a run.</summary>
Public Class ExampleService
    Inherits CustomServiceBase

    Public ReadOnly Runs As New Threading.ManualResetEvent(False)
    Public RunCount As Integer

    Public Overrides ReadOnly Property Name As String = "ExampleService"

    ''' <summary>Due one second after the last run; the base polls every 30 seconds.</summary>
    Public Overrides ReadOnly Property Interval As Integer = 1

    Public Overrides Sub StartService()
        ScheduleOption = eScheduleOption.eEvery
    End Sub

    Protected Overrides Sub Elapsed()
        RunCount += 1
        Console.WriteLine("  service ran at " & Date.UtcNow.ToString("HH:mm:ss") & " UTC (run " & RunCount & ")")
        Runs.Set()
    End Sub
End Class
