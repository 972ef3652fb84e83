' Thin shared helpers over the session's Transactor that begin, commit, roll back and count nested
' database transactions for a Plugin, appending a caller tag to each message. CommitAll uses
' TranCount to learn the nesting depth and then calls Commit once per level, so the wrapper's
' methods depend on one another through the Transactor's own counter.
Imports System.Guid

<CLSCompliant(False)>
Public Class DBTransactionWrapper

  Public Shared Sub Begin(ByVal Plugin As Plugin, ByVal s As String)
    ' Each Begin passes a newly generated GUID string to BeginTrans, so no two calls share an
    ' identifier.
    Plugin.SessionContext.Transactor.BeginTrans(NewGuid().ToString())

    WriteToLog(Plugin, s & ":Begin Transaction")
  End Sub

  Public Shared Sub Commit(ByVal Plugin As Plugin, ByVal s As String)
    Plugin.SessionContext.Transactor.Commit()

    WriteToLog(Plugin, s & ":Commit Transaction")
  End Sub

  Public Shared Sub Rollback(ByVal Plugin As Plugin, ByVal s As String)
    Plugin.SessionContext.Transactor.Rollback()

    WriteToLog(Plugin, s & ":Rollback Transaction")
  End Sub

  ''' <summary>
  ''' Composes the message before reading the count, so the count returned is the one read after any
  ''' trace work.
  ''' </summary>
  Public Shared Function TranCount(ByVal Plugin As Plugin, ByVal s As String) As Integer
    WriteToLog(Plugin, s & ":Transaction Count")

    Return Plugin.SessionContext.Transactor.TranCount
  End Function

  ''' <summary>
  ''' The message is composed only when TraceInfo is on, so the Transactor's count and description
  ''' chain are queried only in that case.
  ''' </summary>
  Private Shared Sub WriteToLog(ByVal Plugin As Plugin, ByVal Message As String)
    If PluginListener.PluginTrace().TraceInfo() Then
      Dim sLogMessage As String = Message & " " &
                                  "TranCount:" & Plugin.SessionContext.Transactor.TranCount.ToString() & " " &
                                  "Chain:" & Plugin.SessionContext.Transactor.DescriptionChain
    End If
  End Sub

  ''' <summary>
  ''' The depth is read once, then Commit runs that many times. For example, a count of 3 gives
  ''' three Commit calls tagged ":From CommitAll", and a count of 0 or less commits nothing.
  ''' </summary>
  Public Shared Sub CommitAll(ByVal Plugin As Plugin, ByVal s As String)
    Dim TranCount2 As Integer = TranCount(Plugin, s)

    While TranCount2 > 0
      Commit(Plugin, s & ":From CommitAll")
      TranCount2 = TranCount2 - 1
    End While
  End Sub
End Class
