#Region " Imports "

Imports System.Text
Imports System.IO
Imports System.Diagnostics

Imports Eltelix.PIA.RE7
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.Adapter.RE.LO

#End Region

''' <summary>
''' Trace Listener for the Luminate Online plugin
''' </summary>
''' <remarks></remarks>
Public Class PluginListener
	Inherits System.Diagnostics.TraceListener
#Region " Class Members "
	Private TraceFile As String = String.Empty
	Private TraceEnabled As Boolean = False
	Private mLevel As Integer = 0
	'able to manipulate output based on level
	Private Shared mPluginTrace As TraceSwitch = Nothing
#End Region
#Region " Public Methods "
	''' <summary>
	''' This Function returns the legacy netCommunity generic trace log log options enumeration. In the new web API the individual 
	''' settings are determined by the trace switch option below:
	''' </summary>
	''' <remarks>
	'''     Off - No Tracing
	'''     Error - Trace Exceptions
	'''     Warning - Trace Warnings (TraceWarning statements)
	'''     Info - Trace Information (Currently no information tracing is being done)
	'''     Verbose - Trace Enter, Exit statements in Addition to all other TraceLevels
	''' </remarks>
	Public Shared Function PluginTrace() As TraceSwitch

		' The switch is created once on first use and shared by every listener; its level
		' comes from the configured "FunctionTraceSwitch".
		If mPluginTrace Is Nothing Then
			mPluginTrace = New TraceSwitch("FunctionTraceSwitch", "FunctionTrace Module")
		End If
		Return mPluginTrace
	End Function
	''' <summary>
	''' Write is routed to WriteLine, so every fragment becomes its own timestamped line.
	''' </summary>
	Public Overloads Overrides Sub Write(ByVal Message As String)
		WriteLine(Message)
	End Sub
	Public Overloads Overrides Sub WriteLine(ByVal Message As String)
		LogMessage(Message)
	End Sub


#End Region
	''' <summary>
	''' Without a file name tracing stays disabled and LogMessage writes nothing.
	''' </summary>
	Public Sub New()
		MyBase.New("PluginListener")
	End Sub
	Public Sub New(ByVal sFile As String)
		MyBase.New("PluginListener")
		TraceFile = sFile
		TraceEnabled = True
		LogMessage("Starting Trace")
	End Sub
	Public Sub LogMessage(ByVal sMsg As String)
		'Function Level logging.
		Try

			If TraceEnabled Then
				Dim sMessage As String
				' An exit line is outdented before it is built, and an enter line indents only
				' what follows, so the pair sits at one depth. Example: an Enter at level 1
				' gets 2 spaces, the lines inside get 4, and the Exit gets 2 again.
				If sMsg.Contains(":Exit") Then
					mLevel -= 1
					'only reduce indent if we really added an indent
					If mLevel < 0 Then mLevel = 0
				End If

				Dim stbTraceMessage As New StringBuilder
				stbTraceMessage.Append(Now() & vbTab)
				stbTraceMessage.Append(" "c, mLevel * 2)
				'This carriage return replacement stops log messages from being on seperate lines.
				stbTraceMessage.Append(sMsg.Replace(vbCrLf, " "))
				sMessage = stbTraceMessage.ToString

				If sMsg.Contains(":Enter") Then mLevel += 1

				' The file is opened in append mode for every message, so lines from earlier
				' runs are kept.
				Using sw As New StreamWriter(TraceFile, True)
					sw.WriteLine(sMessage)
					sw.Close()
				End Using
			End If
		Catch ex As Exception

		End Try
	End Sub

End Class
