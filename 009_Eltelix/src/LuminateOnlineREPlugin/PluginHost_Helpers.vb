Imports LuminatePluginBase
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.BBInterfaces

Namespace LuminateOnlineREPlugin

Partial Public Class [PluginHost]

#Region "_PluginHost Only: before merge"
    <Obsolete("changeset 453264, on 3/19/2013, use the MergeConstituent_BeforeMergeRecord2 instead")> _
    Public Sub MergeConstituents_BeforeMergeRecord(ByRef recordFrom As ConstitData.CRecord, ByRef recordTo As ConstitData.CRecord, ByRef deleteConstit As Boolean, ByRef cancelled As Boolean)
        ' This forwards only until the host has called the newer event once. After that, this
        ' handler does nothing, so the merge is not prepared twice. There are no criteria here, so
        ' Nothing is passed.
        If Not supportsBeforeMergeRecord2 Then
            MergeConstituents_BeforeMergeRecord2(recordFrom, recordTo, deleteConstit, cancelled, Nothing)
        End If
    End Sub

    Public Sub MergeConstituents_BeforeMergeRecord2(ByRef recordFrom As ConstitData.CRecord, ByRef recordTo As ConstitData.CRecord, ByRef deleteConstit As Boolean, ByRef cancelled As Boolean, ByRef criteria As Object)
        ' This is stored before anything can return, because AfterMerge uses it to choose where
        ' the IDs come from.
        _deleteFromRE = deleteConstit
        Try
            supportsBeforeMergeRecord2 = True
            ' This is reset on every merge so a value from an earlier merge cannot carry over. An
            ' early return below leaves the merge to go ahead without Luminate Online.
            _merge_doMergeInLO = False
            If _sc Is Nothing Then
                Return
            End If

            Dim context As IBBSessionContext = _sc
            Dim regRoot As String = _sc.RegRoot
            ' ConsolePlugin loads a new console, so rights are checked against the current plugin
            ' files.
            If ConsolePlugin.CurrentUserHasPluginRights(False) Then
                If _merge IsNot Nothing Then
                    _merge.Closedown()
                    _merge = Nothing
                End If
                Windows.Forms.Application.DoEvents()

                Dim loader As New PluginLoader()
                _merge = loader.LoadMerge(Console, recordFrom, recordTo)
                _merge.Context = context
                _merge.RegRoot = regRoot

                ' Exactly one linked side cancels the merge, and the unlinked constituent is
                ' marked dirty. When both or neither are linked, the merge goes on.
                If _merge.FromConstituentIsLinked Xor _merge.ToConstituentIsLinked Then
                    cancelled = True
                    Dim message As String = "The merge cannot be completed, due to one of the constituent not linked with Luminate Online."
                    Dim constituentId As Integer = If(_merge.FromConstituentIsLinked, _merge.ToConstituentID, _merge.FromConstituentID)
                    _merge.DirtyConstituent(constituentId)
                    MsgBox(message, MsgBoxStyle.Information, "Luminate Online")
                End If

                Try
                    Windows.Forms.Application.DoEvents()
                    ' Working out whether a Luminate Online merge is needed talks to the service.
                    ' Any failure cancels the merge rather than merging only in RE.
                    _merge_doMergeInLO = _merge.FromConstituentIsLinked AndAlso _merge.ToConstituentIsLinked AndAlso _merge.CriteriaRequiresMergeInLO(criteria, deleteConstit)
                Catch ex As Exception
                    cancelled = True
                    MsgBox("Connection to Luminate Online could not be established. The merge will be canceled. If the problem persists, contact your system administrator." & vbCrLf & ex.Message, MsgBoxStyle.Information, "Luminate Online")
                End Try

                If Not cancelled AndAlso _merge_doMergeInLO Then
                    Windows.Forms.Application.DoEvents()
                    ' If preparation fails, the merge is cancelled and both the merge helper and
                    ' the console are released, so AfterMerge finds nothing to do.
                    cancelled = Not _merge.PrepareForMerge()
                    If cancelled Then
                        _merge.Closedown()
                        _merge = Nothing
                        Console.CloseDown(True)
                        _console = Nothing
                    End If
                ElseIf Not _merge.FromConstituentIsLinked Then
                    _merge.Closedown()
                    _merge = Nothing
                    Console.CloseDown(True)
                    _console = Nothing
                End If
            Else
                Console.CloseDown(True)
                _console = Nothing
            End If
        Catch ex As Exception
            MsgBox("There was a problem merging in Luminate Online, the merge will be canceled. " & vbCrLf & ex.Message, MsgBoxStyle.Information, "Luminate Online")
            cancelled = True
        End Try
    End Sub
#End Region

#Region "_PluginHost Only: after merge"
    ''' <summary>
    ''' This method fires whenever records are merged (deleted and saved) from the merge assistant.
    ''' </summary>
    ''' After a merge from either within the merge asst, the A/D side panel or the BBIntegration plugin, delete the LinkData entry tied to the survivor's ID.
    Public Sub MergeConstituents_AfterMergeRecord2(ByRef recordTo As ConstitData.CRecord, ByRef recordFrom As ConstitData.CRecord, ByRef mbCanceled As Boolean)
        supportsAfterMergeRecord2 = True
        Try
            ' An LOMergeException cancels the merge without a message from this handler. Any other
            ' error shows its message and also cancels.
            AfterMerge(recordTo, recordFrom)
        Catch ex As LOMergeException
            mbCanceled = True
        Catch ex As Exception
            MsgBox("The merge failed while trying to merge in Luminate Online for the following reason: " & ex.Message)
            mbCanceled = True
        End Try
    End Sub

    Private Sub AfterMerge(ByRef recordTo As ConstitData.CRecord, ByRef recordFrom As ConstitData.CRecord)
        If _merge IsNot Nothing Then
            Try
                ' When the source record is deleted, the IDs come from the merge helper. Otherwise
                ' they are read from the record ID fields.
                If _deleteFromRE Then
                    _merge.UpdateLuminateFieldsInRE(_merge_doMergeInLO)

                    If _merge_doMergeInLO Then
                        _merge.MergeConstituentsInLuminateOnline()
                    End If

                    _merge.CleanupLinkdata(_merge.ToConstituentID.ToString, _merge.FromConstituentID.ToString)
                Else
                    _merge.CleanupLinkdata(recordTo(ERECORDSFields.RECORDS_fld_ID).ToString, recordFrom(ERECORDSFields.RECORDS_fld_ID).ToString)
                End If
            Finally
                ' The helper and console reference are always dropped, even on error, so the next
                ' merge starts from BeforeMergeRecord with new state.
                _merge.Closedown()
                _merge = Nothing

                _console = Nothing
            End Try
        End If
    End Sub

    <Obsolete("As of RE 7.94 (January 2015), RE will use the MergeConstituent_AfterMergeRecord2 instead")> _
    Public Sub MergeConstituents_AfterMergeRecord(ByRef recordTo As ConstitData.CRecord, ByRef recordFrom As ConstitData.CRecord)
        ' Once the newer event has fired, this returns at once so the cleanup runs only once per
        ' merge. This event cannot cancel, so errors only show a message.
        If supportsAfterMergeRecord2 Then
            Return
        End If

        Try
            AfterMerge(recordTo, recordFrom)
        Catch ex As LOMergeException

        Catch ex As Exception
            MsgBox("There was an error running the merge in Luminate Online: " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Console"
    Private Sub InitLocalVariables(ByVal sc As IBBSessionContext)
        _sc = sc
        ' Rights are checked once per initialisation, and ValidForSystem returns this cached
        ' value.
        _validForSystem = Console.CurrentUserHasPluginRights(True)
    End Sub

    Private ReadOnly Property Console() As IBBLuminatePluginMain
        Get
            ' The console is loaded lazily and only while a session context exists. Otherwise this
            ' returns Nothing.
            If _console Is Nothing AndAlso _sc IsNot Nothing Then
                Dim loader As New PluginLoader()
                _console = loader.LoadPlugin(_sc)
                loader = Nothing
            End If
            Return _console
        End Get
    End Property

    Private ReadOnly Property ConsolePlugin() As IBBLuminatePluginMain
        Get
            Try
                If _console Is Nothing AndAlso _sc IsNot Nothing Then
                    Dim loader As New PluginLoader()
                    _console = loader.LoadPlugin(_sc)
                    loader = Nothing
                ElseIf _console IsNot Nothing AndAlso _sc IsNot Nothing Then
                    Dim reloader As New PluginLoader()
                    _console = reloader.LoadPlugin(_sc)
                    reloader = Nothing
                End If
            Catch ex As Exception
                ' Any load failure is reported as out-of-date installation files, and the original
                ' exception is discarded.
                Throw New Exception("Some of your installation files seem to be out of date, please update.")
            End Try
            Return _console
        End Get
    End Property
#End Region

End Class

End Namespace
