''' <summary>
''' Base for scheduled background services. A fixed 30-second timer polls, and TimeToRun decides
''' from Interval and ScheduleOption whether Elapsed runs on that tick.
''' </summary>
Public MustInherit Class CustomServiceBase
  Implements BackgroundServices.INetCommunityService, IDisposable
  Const FIFTEEN_MINUTES As Double = 900000 '15 * 60 * 1000
  Protected moEventLog As EventLog
  Private moTimer As Threading.Timer
  Private mCurrentInterval As Integer = 0 'in seconds
  Protected mRunning As Boolean = False
  Protected mUserRequestedStop As Boolean = False
  Protected mLastRunTime As Date = Date.MinValue
  Protected mIntervalSettings As String
  Protected mOption As eScheduleOption = eScheduleOption.eEvery

  Public MustOverride Sub StartService()

  Protected MustOverride Sub Elapsed()

  Public MustOverride ReadOnly Property Interval() As Integer

  ''' <summary>
  ''' Order matters here. The log source is set before StartService so it can log, and the timer
  ''' is created stopped and armed only at the end. LastRunTime is set to now, so the first run is
  ''' measured from startup rather than from Date.MinValue. An exception leaves the timer unarmed
  ''' and is written to the event log and the file log, as a failed run is.
  ''' </summary>
  Public Sub Start() Implements BackgroundServices.INetCommunityService.Start
    Try
      moEventLog = New EventLog("Eltelix")
      moEventLog.Source = Me.Name
      moTimer = New Threading.Timer(AddressOf TimerCallback, Nothing, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
      StartService()
      mIntervalSettings = IntervalSettings()
      LastRunTime = Date.UtcNow
      StartTimer()

    Catch ex As Exception
      Me.WriteLogEntry(ex.ToString, EventLogEntryType.Error)
      Me.WriteLog(ex.ToString)
    End Try
  End Sub
  Protected Overridable Sub ShutdownCleanUp()
  End Sub
  Private Sub TimerCallback(ByVal state As Object)
    Try
      ' mRunning keeps a later tick from entering Elapsed while an earlier one is still inside
      ' it. It is cleared on both the normal path and the error path.
      If Not Me.mRunning Then
        Me.mRunning = True
        Me.SetCulture(Threading.Thread.CurrentThread)
        Dim sCurrentIntervalSettings As String = Me.IntervalSettings()
        If Me.mIntervalSettings <> sCurrentIntervalSettings Then
          'update the LastRunTime and mIntervalSettigns so we don't get a sudden run because a user changed the interval in the web.config file
          Me.LastRunTime = Date.UtcNow
          Me.mIntervalSettings = sCurrentIntervalSettings
        End If
        If Me.TimeToRun() Then
          Me.Elapsed()
          ' LastRunTime is taken after Elapsed returns, so the next interval counts from the end
          ' of a run. If Elapsed throws, LastRunTime keeps its old value and the run is tried
          ' again on the next 30-second tick.
          Me.LastRunTime = Date.UtcNow
        End If
        Me.mRunning = False
      End If

    Catch ex As Exception
      ' Errors go to both the event log and the file log; a failure in either is swallowed.
      Me.WriteLogEntry(ex.ToString, EventLogEntryType.Error)
      Me.WriteLog(ex.ToString)
      mRunning = False

    End Try
  End Sub
  ''' <summary>
  ''' Sets the thread culture from the web.config file.
  ''' </summary>
  ''' <param name="oThread">The thread to decorate.</param>
  ''' <remarks>
  ''' Looks for a key "AppCulture" in the AppSettings section of web.config
  ''' This method was used over the common method for NetCommunity extension method as it's more of a service thing then
  '''   the "Website" things/app settings/configuration.
  ''' </remarks>
  Private Sub SetCulture(ByVal oThread As Threading.Thread)
    Try
      Dim sCultureName As String = System.Configuration.ConfigurationManager.AppSettings("AppCulture")
      ' A missing or empty AppCulture leaves the thread culture unchanged. An unknown culture
      ' name throws and is swallowed below.
      If Not String.IsNullOrEmpty(sCultureName) Then oThread.CurrentCulture = Globalization.CultureInfo.CreateSpecificCulture(sCultureName)

    Catch ex As Exception

    End Try
  End Sub
  Public ReadOnly Property Running() As Boolean Implements BackgroundServices.INetCommunityService.Running
    Get
      Return mRunning
    End Get
  End Property
  Public ReadOnly Property EventLog() As EventLog
    Get
      Return moEventLog
    End Get
  End Property
  Protected Sub WriteLogEntry(ByVal sMessage As String, ByVal eType As EventLogEntryType)
    Try
      moEventLog.WriteEntry(sMessage, eType)

    Catch securityEx As Security.SecurityException
      'the EnsureEventLog stuff was supposed to do a lot of this,
      'but it's an installer that runs in the same security context as
      'the running app so it doesn't work...
      Try
        ' On a security exception, this registers the source by copying EventMessageFile from
        ' the NetCommunityService source, or a default file, into a subkey named after this
        ' source. It then retries the write once, and any failure here is swallowed.
        Using rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\EventLog\Eltelix", True)
          Dim sValue As String
          Using rSourceKey As Microsoft.Win32.RegistryKey = rKey.OpenSubKey("NetCommunityService")
            sValue = rSourceKey.GetValue("EventMessageFile", "C:\WINDOWS\Microsoft.NET\Framework\v2.0.50727\EventLogMessages.dll")
          End Using
          Using rNewKey As Microsoft.Win32.RegistryKey = rKey.CreateSubKey(Me.moEventLog.Source)
            rNewKey.SetValue("EventMessageFile", sValue)
          End Using
        End Using
        Me.moEventLog.WriteEntry(sMessage, eType)

      Catch
      End Try

    Catch
    End Try
  End Sub
  Private ReadOnly Property CurrentInterval() As Integer
    Get
      ' The polling period is always 30 seconds whatever Interval says; Interval only decides
      ' when Elapsed runs.
      mCurrentInterval = 30
      Return mCurrentInterval
    End Get
  End Property
  ''' <summary>
  ''' Overridable so a subclass can fold more settings into the string that each tick compares to
  ''' detect a change.
  ''' </summary>
  Protected Overridable Function IntervalSettings() As String
    Return Interval.ToString
  End Function
  Protected Property LastRunTime() As Date
    Get
      Return mLastRunTime
    End Get
    Set(ByVal value As Date)
      mLastRunTime = value
    End Set
  End Property
  Protected Property ScheduleOption() As eScheduleOption
    Get
      Return mOption
    End Get
    Set(ByVal value As eScheduleOption)
      mOption = value
    End Set
  End Property
  ''' <summary>
  ''' Interval is in seconds. eNever never runs, and eEvery with an Interval of zero or less never
  ''' runs.
  ''' </summary>
  Protected Overridable Function TimeToRun() As Boolean
    Dim bReturn As Boolean
    Dim iAmount As Integer = Interval

    Select Case Me.ScheduleOption
      Case eScheduleOption.eNever
        bReturn = False

      Case eScheduleOption.eEvery
        If iAmount <= 0 Then
          bReturn = False
        Else
          bReturn = (DateAdd(DateInterval.Second, iAmount, Me.LastRunTime) <= Date.UtcNow)
        End If

      Case eScheduleOption.eDaily
        ' Daily mode runs once the seconds since the last run plus Interval reach one day. For
        ' example, with Interval 3600 and the last run 82800 s ago, 82800 + 3600 = 86400, so it
        ' runs an hour before a full day has passed.
        Dim iDifference As Integer = DateDiff(DateInterval.Second, Me.LastRunTime, Date.UtcNow)
        Dim iAmountInSeconds As Integer = iAmount
        Dim iDayInSeconds As Integer = 24 * 60 * 60 '24 hours, 60 minutes in an hour, 60 seconds in a minute
        If (iDifference + iAmountInSeconds) >= iDayInSeconds Then
          bReturn = True
        Else
          bReturn = False
        End If

    End Select

    Return bReturn
  End Function
  Private Sub ResetCurrentInterval()
  End Sub
  Private Sub ExtendTimerInterval()
  End Sub
  Public MustOverride ReadOnly Property Name() As String Implements BackgroundServices.INetCommunityService.Name
  Protected Overridable ReadOnly Property LogPath() As String
    Get
      Return String.Empty

    End Get
  End Property
  ''' <summary>
  ''' Writes only when LogPath is non-empty. The directory is created on demand and each entry is
  ''' appended with a UTC timestamp. All I/O errors are swallowed.
  ''' </summary>
  Protected Sub WriteLog(ByVal sMessage As String)
    Try
      Dim sLogDir As String = Me.LogPath()
      If Len(sLogDir) > 0 Then
        If Not IO.Directory.Exists(sLogDir) Then IO.Directory.CreateDirectory(sLogDir)
        If IO.Directory.Exists(sLogDir) Then
          Dim stream As New IO.StreamWriter(IO.Path.Combine(sLogDir, Eltelix.Web.Content.Common.App.LogFileName(Me.Name)), True)
          Try
            stream.Write(String.Concat(Date.UtcNow, vbCrLf, vbCrLf, sMessage, vbCrLf, vbCrLf))
          Finally
            stream.Close()
          End Try
        End If
      End If

    Catch ex As Exception
    End Try
  End Sub
  Protected Sub HandleError(ByVal e As Exception)
    Me.WriteLogEntry(e.ToString, EventLogEntryType.Error)
    Me.ExtendTimerInterval()
  End Sub
  ''' <summary>
  ''' Once StopService has set mUserRequestedStop, this never arms the timer again.
  ''' </summary>
  Private Sub StartTimer()
    If Not Me.mUserRequestedStop Then
      Dim iSeconds As Integer = CurrentInterval()
      Me.moTimer.Change(iSeconds * 1000, iSeconds * 1000)
    Else
      System.Threading.Thread.CurrentThread.Abort()
    End If
  End Sub
  Private Sub StopTimer()
    Me.moTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
  End Sub
  ''' <summary>
  ''' Stopping the timer does not end a tick that is already inside Elapsed. ShutdownCleanUp is
  ''' called only in that case, and the result stays False while that run continues.
  ''' </summary>
  Public Overridable Function StopService() As Boolean Implements BackgroundServices.INetCommunityService.StopService
    Me.WriteLogEntry(Me.Name & " Service Stopping...", EventLogEntryType.Information)
    Me.mUserRequestedStop = True
    Me.StopTimer()
    If Me.Running Then Me.ShutdownCleanUp()
    Return (Not Me.Running)
  End Function

#Region " IDisposable Support "
  Private disposedValue As Boolean = False    ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        If Me.moTimer IsNot Nothing Then Me.moTimer.Dispose()
      End If
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

  ''' <summary>
  ''' eEvery is the value mOption starts with.
  ''' </summary>
  Public Enum eScheduleOption
    eNever = 0
    eEvery = 1
    eDaily = 2
  End Enum
End Class
