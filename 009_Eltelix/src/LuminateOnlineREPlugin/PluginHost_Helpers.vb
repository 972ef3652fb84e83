Imports LuminatePluginBase
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.BBInterfaces

Namespace LuminateOnlineREPlugin

Partial Public Class [PluginHost]

#Region "_PluginHost Only: after merge"
    ''' <summary>
    ''' This method fires whenever records are merged (deleted and saved) from the merge assistant.
    ''' </summary>
    ''' After a merge from either within the merge asst, the A/D side panel or the BBIntegration plugin, delete the LinkData entry tied to the survivor's ID.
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
                ' The helper and console are always closed down and dropped, even on error, so the next
                ' merge starts from BeforeMergeRecord with new state.
                _merge.Closedown()
                _merge = Nothing

                If _console IsNot Nothing Then
                    _console.CloseDown(True)
                End If
                _console = Nothing
            End Try
        End If
    End Sub

#End Region

End Class

End Namespace
