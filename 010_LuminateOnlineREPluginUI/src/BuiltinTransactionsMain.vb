' Acts as the plugin entry the transaction host talks to. Init stores the host and builds the
' BuiltinTransactionTypes table, which TransactionTypes then hands out. Init has to run before
' GetTransactionCounts; otherwise that method works on a Nothing table and reports the failure in
' a message box. GetTransactionCounts first runs TransactionCleanup.DataCleanup and, only if that
' succeeds, asks the gift and constituent types to count, tracing the results when the info level
' is on. Exceptions in GetTransactionCounts end in a message box instead of propagating.
Imports RalsaTec.TransactionProcessing

<CLSCompliant(False)>
Public Class BuiltinTransactionsMain
    Implements ITransactionsPlugin

    Private mPluginHost As ITransactionProcessorHost

    Private mTransTypes As BuiltinTransactionTypes

    Private mPlugin As Plugin

    Public Sub New(oPlugin As Plugin)
        ' Only stores the plugin; the type table is built later in Init.
        mPlugin = oPlugin

    End Sub

    Public Sub Init(Host As ITransactionProcessorHost) Implements ITransactionsPlugin.Init
        mPluginHost = Host
        ' Each Init builds a fresh table, dropping any earlier types and their counts.
        mTransTypes = New BuiltinTransactionTypes(mPlugin)
    End Sub

    Public Sub GetTransactionCounts() Implements ITransactionsPlugin.GetTransactionCounts
        Try
            ' If cleanup fails, its message is shown and counting is skipped entirely.
            Call TransactionCleanup.DataCleanup(mPlugin)
        Catch lexc As Exception
            MsgBox(lexc.Message, vbInformation, mPlugin.SessionContext.MsgBoxCaption)
            Exit Sub
        End Try

        Try
            With mTransTypes

                ' The return values are discarded, and the trace below reads Count afterwards.
                ' Item gives Nothing for an unknown key, and the resulting exception lands in the
                ' Catch below.
                .Item("9DC7AD6E-BDAD-4704-A719-4610D665B33A").GetTransactionCount()
                .Item("DCEAFCC7-0290-488e-A194-953DE66D6AAB").GetTransactionCount()

                ' PluginTrace creates the shared switch on first use; TraceInfo is True when its
                ' level is Info or Verbose.
                If PluginListener.PluginTrace.TraceInfo Then
                    Trace.WriteLine("+    Constituent Transaction (" & "DCEAFCC7-0290-488e-A194-953DE66D6AAB" & ") count:" & .Item("DCEAFCC7-0290-488e-A194-953DE66D6AAB").Count.ToString)
                    Trace.WriteLine("+    Gift Transaction (" & "9DC7AD6E-BDAD-4704-A719-4610D665B33A" & ") count:" & .Item("9DC7AD6E-BDAD-4704-A719-4610D665B33A").Count.ToString)
                End If
            End With

        Catch exc As Exception
            MsgBox(exc.Message, vbInformation, mPlugin.SessionContext.MsgBoxCaption)
            Exit Sub
        End Try

    End Sub

    Public Sub HandleErrors(Message As String, ex As Exception, Optional proxy As Object = Nothing) Implements ITransactionsPlugin.HandleErrors
        ' Message and proxy are ignored; only the exception is passed to the plugin's handler.
        mPlugin.HandleException(ex, mPlugin.SessionContext.MsgBoxCaption, False)
    End Sub

    Public ReadOnly Property Host() As ITransactionProcessorHost Implements ITransactionsPlugin.Host
        Get
            Return mPluginHost
        End Get
    End Property

    ''' <summary>
    ''' This property is an interface to expose any optional web services
    ''' the processor provides.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PluginServiceProxy As Object Implements RalsaTec.TransactionProcessing.ITransactionsPlugin.PluginServiceProxy
        Get
            ' No service proxy is offered.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns a ITransactionTypes object containing all the ITransactionProcessor objects that this plugin defines
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TransactionTypes() As ITransactionTypes Implements ITransactionsPlugin.TransactionTypes
        Get
            Return mTransTypes
        End Get
    End Property


End Class
