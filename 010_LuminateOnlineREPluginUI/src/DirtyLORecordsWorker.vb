' Runs one remote call on a background thread: the DoWork handler passes the record IDs and the
' API URL, key and credentials from Options, with a True flag, to DirtyConsById.GetResponse.
Imports System.ComponentModel
Imports Eltelix.WebServices.Adapter.RE.LO

Public Class DirtyLORecordsWorker
    Inherits BackgroundWorker
    Private records As List(Of Integer)
    Private options As Options
    Public Sub New(records As List(Of Integer), options As Options)
        Me.records = records
        Me.options = options
    End Sub

    Private Sub dirtyRecords(sender As Object, e As DoWorkEventArgs) Handles Me.DoWork

        ' The worker reports no result, so this call's response is discarded.
        Eltelix.OpenAPI.Proxy.V1_0.Constituent.DirtyConsById.GetResponse(options.ConvioAPIURL,
                options.ConvioAPIKey,
                options.ConvioAPIUsername,
                options.ConvioAPIPassword,
                True, records)
    End Sub
End Class
