' Writes categorized trace output through System.Diagnostics.Trace, gated by switches read from
' the application's diagnostics configuration. TraceThisMsg maps each message type to its switch,
' and WriteLine uses it to decide whether to trace; error messages also go to the Windows event
' log whatever the switch says. The Execute wrappers run SqlCommand calls and, when SQL tracing is
' on, bracket them with a header, elapsed time and a footer. The header indents and the footer
' unindents, and the footer sits in a Finally, so the indent level stays balanced even when the
' command throws.
Option Strict On
Imports System.Data.SqlClient

Namespace UtilityCode
Public Module TraceMessage

    Public Enum MessageType
        '-------------------------------------------
        'Simple Debug.Write trace messages
        'REQUIRES Trace.Listeners.Add() to redirect output
        'output is sent to a file. 
        '-------------------------------------------
        InfoMsg
        WarningMsg
        WarningSecurityFail
        ErrorMsg
        StopWatchMsg
        SQLStatement
        VerboseOnlyMsg
    End Enum

    'Individual trace settings
    Private m_SQLSwitch As New BooleanSwitch("TraceSQL", "Traces SQL statements")
    Private m_StopWatch As New System.Diagnostics.BooleanSwitch("TraceStopWatch", "Traces Stopwatch times")

    'Add timestamp to each message
    ' -> this may be overkill though
    Private m_AddTimeStamp As New System.Diagnostics.BooleanSwitch("TraceAddTimeStamp", "Adds timestamps to TraceMessage statements")

    ''' <summary>
    ''' The general level covers error, warning, info and verbose messages; SQL and stopwatch
    ''' messages have their own switches instead.
    ''' </summary>
    Private m_GeneralMessageSwitch As New System.Diagnostics.TraceSwitch("TraceGeneral", "General trace statements")

    ''' <summary>
    ''' Runs once, before the module is first used; at Verbose level it switches on SQL and
    ''' stopwatch tracing even if their own settings are off.
    ''' </summary>
    Sub New()
        'EVERTHING ON in Verbose mode
        If m_GeneralMessageSwitch.Level = Diagnostics.TraceLevel.Verbose Then
            m_SQLSwitch.Enabled = True
            m_StopWatch.Enabled = True
        End If

        Trace.WriteLine("-----BB TRACE MESSAGE START " & Now.ToString & " -----")
    End Sub

    Public ReadOnly Property TimeStampsEnabled() As Boolean
        Get
            Return m_AddTimeStamp.Enabled
        End Get
    End Property


    Public ReadOnly Property StopWatchTracingEnabled() As Boolean
        Get
            Return m_StopWatch.Enabled
        End Get
    End Property


    Public ReadOnly Property SQLTracingEnabled() As Boolean
        Get
            Return m_SQLSwitch.Enabled
        End Get
    End Property

    Public ReadOnly Property GeneralTraceLevel() As Diagnostics.TraceLevel
        Get
            Return m_GeneralMessageSwitch.Level
        End Get
    End Property


    ''' <summary>
    ''' Returns False for any value not listed, since the function then ends without a Return.
    ''' </summary>
    Public Function TraceThisMsg(ByVal msg As MessageType) As Boolean
        Select Case msg
            Case MessageType.ErrorMsg
                Return m_GeneralMessageSwitch.TraceError
            Case MessageType.WarningMsg, MessageType.WarningSecurityFail
                Return m_GeneralMessageSwitch.TraceWarning
            Case MessageType.SQLStatement
                Return m_SQLSwitch.Enabled
            Case MessageType.InfoMsg
                Return m_GeneralMessageSwitch.TraceInfo
            Case MessageType.StopWatchMsg
                Return m_StopWatch.Enabled
            Case MessageType.VerboseOnlyMsg
                Return m_GeneralMessageSwitch.TraceVerbose
        End Select
    End Function

    Public Sub WriteLine(ByVal msg As String)
        WriteLine(msg, MessageType.InfoMsg)
    End Sub

    ''' <summary>
    ''' Output is written with the category name, so a traced warning appears under Warning and a
    ''' SQL statement under SQL.
    ''' </summary>
    Public Sub WriteLine(ByVal msg As String, ByVal msgType As MessageType)
        Try
            If TraceThisMsg(msgType) Then
                If m_AddTimeStamp.Enabled Then
                    msg = Date.Now.ToString & vbTab & msg
                End If
                Trace.WriteLine(msg, MessageCategory(msgType))
            End If
            ' The event log entry uses msg as changed above, so it carries the timestamp only when
            ' this message was also traced with timestamps on.
            If msgType = MessageType.ErrorMsg Then
                'Always dual trace error messages
                System.Diagnostics.EventLog.WriteEntry("Eltelix.Core.TraceMessage", msg, EventLogEntryType.Error)
                Trace.Flush()
            End If

        Catch ex As Exception
            'EAT IT
        End Try
    End Sub


    ''' <summary>
    ''' Only three types map to their own entry type; stopwatch, SQL, verbose and security warnings
    ''' all map to Information.
    ''' </summary>
    Public Function GetEventLogEntryType(ByVal msg As MessageType) As EventLogEntryType
        Select Case msg
            Case MessageType.ErrorMsg
                Return EventLogEntryType.Error
            Case MessageType.InfoMsg
                Return EventLogEntryType.Information
            Case MessageType.WarningMsg
                Return EventLogEntryType.Warning
            Case Else
                Return EventLogEntryType.Information
        End Select
    End Function


    Public Function MessageCategory(ByVal msg As MessageType) As String
        Select Case msg
            Case MessageType.ErrorMsg
                Return "Error"
            Case MessageType.InfoMsg
                Return "Info"
            Case MessageType.StopWatchMsg
                Return "StopWatch"
            Case MessageType.WarningMsg
                Return "Warning"
            Case MessageType.WarningSecurityFail
                Return "Security Warning"
            Case MessageType.SQLStatement
                Return "SQL"
            Case MessageType.VerboseOnlyMsg
                Return "Verbose "
            Case Else
                Return "Other"
        End Select
    End Function

    ''' <summary>
    ''' Opens an indent that WriteSQLCommandFooter closes; the two must stay paired or all later
    ''' trace output shifts.
    ''' </summary>
    Private Sub WriteSQLCommandHeader(ByVal cmd As SqlCommand, ByVal desc As String)
        Trace.WriteLine("--BEGIN--", "SQL")
        Trace.Indent()
        ' Len of Nothing is 0, so a missing description is skipped just like an empty one.
        If Len(desc) > 0 Then
            Trace.WriteLine("Desc:" & vbTab & desc)
        End If
        Trace.WriteLine("Timeout:" & vbTab & cmd.CommandTimeout.ToString)
        Trace.WriteLine(cmd.CommandText)
        Trace.Flush()
    End Sub

    Public Function ExecuteNonQuery(ByVal cmd As SqlCommand, ByVal desc As String) As Integer
        Dim sw As StopWatchTimer

        ' The switch is read once so that the header, the elapsed time and the footer are all
        ' written or all skipped, even if the setting changes during the call; sw is only used
        ' under this same flag.
        Dim TraceSQL As Boolean = SQLTracingEnabled
        If TraceSQL Then
            WriteSQLCommandHeader(cmd, desc)
            sw = New StopWatchTimer
        End If
        Try
            Dim rowCount As Integer
            rowCount = cmd.ExecuteNonQuery
            If TraceSQL Then
                Trace.WriteLine("Elapsed:" & vbTab & sw.LapTimeHMS)
                Trace.WriteLine(rowCount & " rows.")
            End If
            Return rowCount
        Catch ex As Exception
            If TraceSQL Then
                WriteSQLException(ex)
            End If
            ' A bare Throw rethrows the original exception with its stack trace unchanged.
            Throw
        Finally
            ' Runs on both success and failure, restoring the indent that the header opened.
            If TraceSQL Then
                WriteSQLCommandFooter()
            End If
        End Try
    End Function

    Private Sub WriteSQLCommandFooter()
        Trace.Unindent()
        Trace.WriteLine("--END--", "SQL")
        Trace.Flush()
    End Sub

    Public Function ExecuteScalar(ByVal cmd As SqlCommand, ByVal desc As String) As Object
        Dim sw As StopWatchTimer

        Dim TraceSQL As Boolean = SQLTracingEnabled
        If TraceSQL Then
            WriteSQLCommandHeader(cmd, desc)
            sw = New StopWatchTimer
        End If
        Try
            Dim o As Object
            o = cmd.ExecuteScalar
            If TraceSQL Then
                ' ExecuteScalar returns Nothing when there is no row, so this guard keeps ToString
                ' from being called on it.
                If Not o Is Nothing Then
                    Trace.WriteLine("Result:" & vbTab & o.ToString)
                Else
                    Trace.WriteLine("No result")
                End If
                Trace.WriteLine("Elapsed:" & vbTab & sw.LapTimeHMS)
            End If
            Return o
        Catch ex As Exception
            If TraceSQL Then
                WriteSQLException(ex)
            End If
            Throw
        Finally
            If TraceSQL Then
                WriteSQLCommandFooter()
            End If
        End Try
    End Function

    Private Sub WriteSQLException(ByVal ex As Exception)
        Trace.WriteLine("Exception:" & vbTab & ex.GetType.FullName, "SQL")
        Trace.Indent()
        Trace.WriteLine("Msg:" & vbTab & ex.Message, "SQL")
        Trace.Unindent()
        If m_GeneralMessageSwitch.TraceVerbose Then
            Trace.WriteLine("Stack Trace:")
            Trace.Indent()
            Trace.Indent()
            Trace.WriteLine(ex.StackTrace)
            Trace.Unindent()
            Trace.Unindent()
        End If
        Trace.Flush()
    End Sub

    Public Function ExecuteReader(ByVal cmd As SqlCommand, ByVal behavior As System.Data.CommandBehavior, ByVal desc As String) As SqlDataReader
        Dim sw As StopWatchTimer

        Dim TraceSQL As Boolean = SQLTracingEnabled
        If TraceSQL Then
            ' The behavior name is added to the description, so a description of "Load" with the
            ' default behavior is traced as "Load.Default".
            WriteSQLCommandHeader(cmd, desc & "." & behavior.ToString)
            sw = New StopWatchTimer
        End If
        Try
            Dim rdr As SqlDataReader
            rdr = cmd.ExecuteReader(behavior)
            If TraceSQL Then
                Trace.WriteLine("Elapsed:" & vbTab & sw.LapTimeHMS)
            End If
            Return rdr
        Catch ex As Exception
            If TraceSQL Then
                WriteSQLException(ex)
            End If
            ' Bitwise test, so this also fires when SchemaOnly is combined with other behavior
            ' flags.
            If (behavior And CommandBehavior.SchemaOnly) <> 0 Then
                'In error cases with schema only, I know I have seen 
                'behavior where non-schema reads work from then on, 
                'without error.  My immediate fix for this was to turn
                'schema only off in this trace code, which alters the command
                'of course, but lets us see a trace of exactly what the calling
                'code is doing.  This code could be eliminated or converted to
                'something that was an option as code progresses into real production.
                If Not cmd Is Nothing Then
                    Try
                        ' This replaces the caller's CommandText for good, so the command can no
                        ' longer be reused as it was; any error from this step is ignored and the
                        ' original exception is still rethrown below.
                        cmd.CommandText = "SET FMTONLY OFF"
                        cmd.ExecuteNonQuery()
                    Catch
                    End Try
                End If
            End If
            Throw
        Finally
            If TraceSQL Then
                WriteSQLCommandFooter()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Passes CommandBehavior.Default, so SQL traces from this overload show ".Default" after the
    ''' description.
    ''' </summary>
    Public Function ExecuteReader(ByVal cmd As SqlCommand, ByVal desc As String) As SqlDataReader
        'Default to default behavior
        Return ExecuteReader(cmd, CommandBehavior.Default, desc)
    End Function

    ''' <summary>
    ''' Unlike WriteLine, this does not catch its own errors, so a failed event log write reaches
    ''' the caller.
    ''' </summary>
    Public Sub TraceException(ByVal ex As Exception)
        Dim bTraceVerbose As Boolean
        If ex Is Nothing Then Exit Sub
        'If an exception occurs, always log an event.
        '(We wouldn't need to trace if tracing weren't a big pain
        'in the ass ;-); if something goes wrong, hitting the log
        'is a good way to let the system administration/support
        'folks know about it)
        System.Diagnostics.EventLog.WriteEntry("Eltelix.Core.TraceMessage", ex.Message, EventLogEntryType.Error)

        ' Reports the exception type, its message and one level of inner exception; deeper inner
        ' exceptions are not traced.
        If TraceThisMsg(MessageType.ErrorMsg) Then
            bTraceVerbose = m_GeneralMessageSwitch.TraceVerbose
            Trace.WriteLine("Exception:" & vbTab & ex.GetType.FullName, "Error")
            Trace.Indent()
            Trace.WriteLine("Msg:" & vbTab & ex.Message)
            If Not ex.InnerException Is Nothing Then
                Trace.WriteLine("InnerException:" & vbTab & ex.InnerException.GetType.FullName)
                Trace.Indent()
                Trace.WriteLine("Msg:" & vbTab & ex.InnerException.Message)
                Trace.Unindent()
            End If
            Trace.Unindent()
            ' The stack trace is only written at Verbose level, indented two levels below the
            ' header line.
            If bTraceVerbose Then
                Trace.WriteLine("Stack Trace:")
                Trace.Indent()
                Trace.Indent()
                Trace.WriteLine(ex.StackTrace)
                Trace.Unindent()
                Trace.Unindent()
            End If
            Trace.Flush()
        End If
    End Sub


End Module
End Namespace
