' Measures elapsed wall-clock time from a start point that is captured at construction or on
' Reset, and writes lap times through TraceMessage as tab-separated text prefixed with the stored
' description. Lap time is recomputed from DateTime.Now on every read, so nothing is stopped or
' accumulated.
Namespace UtilityCode
  Public Class StopWatchTimer

    Private m_StartTime As DateTime
    Private m_bTrace As Boolean
    Private m_sDesc As String

    Public Sub New()
      m_StartTime = DateTime.Now

    End Sub

    ''' <summary>
    ''' The description is written before the clock is read, so the trace write itself is not
    ''' counted in the lap time.
    ''' </summary>
    Public Sub New(ByVal traceDescription As String)
      m_sDesc = traceDescription
      TraceMessage.WriteLine(traceDescription, TraceMessage.MessageType.InfoMsg)
      m_StartTime = DateTime.Now
    End Sub

    Public Sub Reset(ByVal traceDescription As String)
      m_sDesc = traceDescription
      m_StartTime = DateTime.Now
    End Sub

    Public Sub Reset()
      m_StartTime = DateTime.Now
    End Sub

    Public Sub TraceElapsed(ByVal desc As String)
      TraceMessage.WriteLine(m_sDesc & vbTab & desc & vbTab & LapTimeHMS, TraceMessage.MessageType.StopWatchMsg)
    End Sub
    Public Sub TraceElapsed()
      TraceMessage.WriteLine(m_sDesc & vbTab & LapTimeHMS, TraceMessage.MessageType.StopWatchMsg)
    End Sub

    Public ReadOnly Property LapTime() As TimeSpan
      Get
        Return System.DateTime.Now.Subtract(m_StartTime)
      End Get
    End Property

    Public ReadOnly Property StartTime() As DateTime
      Get
        Return m_StartTime
      End Get
    End Property

    Public ReadOnly Property LapTimeHMS() As String
      Get
        Return ToHMS(LapTime)
      End Get
    End Property

  End Class

End Namespace
