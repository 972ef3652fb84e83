Option Explicit On

Imports PIA_RELib7 = Eltelix.PIA.RE7.RELibB
Imports PIA_RELib7UI = Eltelix.PIA.RE7.RELibUI
Imports PIA_RECoreBB = Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.WebServices.Adapter.RE.LO

Module CodeTable

    ''' <summary>
    ''' Will fill the dropdown with the active entries of the code table
    ''' </summary>
    ''' <param name="plugin"></param>
    ''' <param name="dropDown"></param>
    ''' <param name="codeTableNum"></param>
    ''' <param name="selectedValue"></param>
    ''' <remarks></remarks>
    Public Sub LoadCodeTableDD(ByVal plugin As Plugin, ByVal dropDown As ComboBox, ByVal codeTableNum As PIA_RECoreBB.ECodeTableNumbers, Optional ByVal selectedValue As Int32 = 0)
        ' A null dropdown is skipped with nothing loaded or selected.
        If dropDown IsNot Nothing Then
            dropDown.Items.Clear()
            Dim oTableEntries As New PIA_RELib7.CTableEntries
            oTableEntries.Init(plugin.SessionContext, codeTableNum)
            For Each oTableEntry As PIA_RELib7.CTableEntry In oTableEntries
                ' Only active entries are offered as choices. A saved entry that has since gone
                ' inactive still shows, because it is set through Text below rather than picked
                ' from Items.
                If CBool(oTableEntry.Fields(PIA_RELib7.ETableEntryFields.TABLEENTRIES_ACTIVE)) Then
                    dropDown.Items.Add(oTableEntry.Fields(PIA_RELib7.ETableEntryFields.TABLEENTRIES_LONG_DESC))
                End If

                'Make sure you dispose of the various EnumField objects as I. Fields returns a new object every time
                oTableEntry.CloseDown()
            Next

            oTableEntries.CloseDown()
            oTableEntries = Nothing

            ' A selectedValue of zero or less means nothing is saved yet, so the text is left
            ' empty.
            If selectedValue > 0 Then
                dropDown.Text = plugin.CodeTableServer.GetTableEntryDescription(selectedValue, codeTableNum)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Will validate that the value selected/entered is valid
    ''' </summary>
    ''' <param name="plugin"></param>
    ''' <param name="dropDown"></param>
    ''' <param name="codeTableNumber"></param>
    ''' <param name="codeType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function Validate(ByVal plugin As Plugin, ByVal dropDown As ComboBox, ByVal codeTableNumber As PIA_RECoreBB.ECodeTableNumbers, ByVal codeType As String) As Boolean
        Dim bResult As Boolean = True
        Dim oTableEntry As PIA_RELib7.CTableEntry = Nothing
        Dim sText As String

        Try


            'make sure that a system code table isn't selected
            sText = dropDown.Text()
            ' An empty box counts as valid, so the user can leave the field without choosing a
            ' source.
            If Len(sText) = 0 Then
                Return True
            End If

            Dim entryID As Integer
            Dim entryExists As Boolean
            ' The lookup is by description. Any ID above zero means the entry is already in the
            ' table.
            entryID = plugin.CodeTableServer.GetTableEntryID(sText, codeTableNumber, False)
            If entryID > 0 Then
                entryExists = True
            End If

            If Not entryExists Then
                ' If the text is unknown, the user is asked whether to add it. Answering No, or
                ' lacking rights, returns False so the caller can block the change.
                bResult = AddCodeTableEntry(plugin, sText, codeTableNumber, False, codeType) = Windows.Forms.DialogResult.Yes
                If bResult Then
                    dropDown.Text = ""
                    ' The new text is added to the list and selected, so the dropdown matches the
                    ' table without a reload.
                    dropDown.SelectedIndex = dropDown.Items.Add(sText)
                End If
            End If

        Catch ex As Exception
            If oTableEntry IsNot Nothing Then
                oTableEntry.CloseDown()
                oTableEntry = Nothing
            End If
            ' If an exception comes before the add prompt, bResult is still True. The message is
            ' shown but the field still passes.
            MsgBox(ex.Message, MsgBoxStyle.Information, plugin.SessionContext.MsgBoxCaption)
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Will create a new codetable
    ''' </summary>
    ''' <param name="plugin"></param>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeNewCodeTable(ByVal plugin As Plugin, ByVal name As String) As Integer
        'Check whether code table has already been created
        For Each oCodeTable As PIA_RELib7.CCodeTable In plugin.CodeTableServer.CodeTables
            ' This is an exact description match. The existing table's ID is returned, so calling
            ' again with the same name never makes a duplicate table.
            If oCodeTable.Fields(PIA_RELib7.ECodeTableFields.CODETABLES_ID_DESC) = name Then
                Return CInt(oCodeTable.Fields(PIA_RELib7.ECodeTableFields.CODETABLES_ID))
            End If
        Next

        'Add new code table 
        Dim oTable As New PIA_RELib7.CCodeTableClass()
        oTable.Init(plugin.SessionContext)
        ' The ID is reserved from the server before Save, and read back after Save as the value to
        ' return.
        oTable.Fields(PIA_RELib7.ECodeTableFields.CODETABLES_ID) = plugin.CodeTableServer.GetNextCodeTablesID(True)
        oTable.Fields(PIA_RELib7.ECodeTableFields.CODETABLES_ID_VAL) = 0
        oTable.Fields(PIA_RELib7.ECodeTableFields.CODETABLES_SYS_CODE_TABLE) = 0 'local
        oTable.Fields(PIA_RELib7.ECodeTableFields.CODETABLES_ACTIVE) = True
        oTable.Fields(PIA_RELib7.ECodeTableFields.CODETABLES_ID_DESC) = name
        oTable.Save()
        Dim newCodeTableID As Integer = CInt(oTable.Fields(PIA_RELib7.ECodeTableFields.CODETABLES_ID))
        oTable.CloseDown()

        Return newCodeTableID
    End Function

    ''' <summary>
    ''' Adds a new entry to the code table. If the entry already exists then nothing is done.
    ''' </summary>
    ''' <param name="plugin"></param>
    ''' <param name="contents">The entry to add, or the actual entry that gets added to the code table</param>
    ''' <param name="codeNum">The code table id</param>
    ''' <param name="useShort"></param>
    ''' <returns>DialogResult.Yes if the entry already exists, if user wants to add the code,   
    ''' or DialogResult.No if entry doesn't exist and user doesn't want to add the code</returns>
    ''' <remarks></remarks>
    Public Function AddCodeTableEntry(ByVal plugin As Plugin, ByVal contents As String, ByVal codeNum As PIA_RECoreBB.ECodeTableNumbers, ByVal useShort As Boolean, Optional codeTableName As String = "table") As DialogResult
        Dim result As DialogResult
        ' An entry that already exists returns Yes without prompting.
        If IsTableEntry(plugin, codeNum, contents, useShort) Then
            result = DialogResult.Yes
        Else
            Dim caption As String = "Do you wish to add '" & contents & "' as a new " & codeTableName & " code?"
            Dim title As String = "Add Code Table Entry?"
            Select Case MessageBox.Show(caption, title, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                Case DialogResult.Yes
                    ' Rights are checked only after the user agrees to add. A refusal returns No
                    ' even though the user chose Yes.
                    If plugin.SessionContext.Security.AccessToCodeTables(codeNum) = False Then
                        MsgBox("User does not have rights to add the code table entry. Please contact your administrator.", MsgBoxStyle.Exclamation, plugin.SessionContext.MsgBoxCaption)
                        Return DialogResult.No
                    Else
                        ' Security was already checked above, so checkSecurity is False here.
                        EnsureTableEntry(plugin, codeNum, contents, useShort, False)
                        result = DialogResult.Yes
                    End If

                Case DialogResult.No
                    result = DialogResult.No

                Case Else

            End Select
        End If
        Return result
    End Function


    Public Function IsTableEntry(ByVal oPlugin As Plugin, ByVal codeNum As PIA_RECoreBB.ECodeTableNumbers, ByRef sEntry As String, Optional ByRef TableEntryID As Integer = 0) As Boolean
        ' Matching uses the plugin's short-or-long description setting, not a flag from the
        ' caller.
        Return Common.IsTableEntry(oPlugin.SessionContext, oPlugin.CodeTableServer, codeNum, sEntry, oPlugin.UseShortDescription, TableEntryID)
    End Function

    Public Function EnsureTableEntry(ByVal oPlugin As Plugin, ByVal codeNum As PIA_RECoreBB.ECodeTableNumbers, ByRef sEntry As String, Optional PromptToAdd As Boolean = False, Optional checkSecurity As Boolean = True) As Integer
        Return Common.EnsureTableEntry(oPlugin.SessionContext, oPlugin.CodeTableServer, codeNum, sEntry, oPlugin.UseShortDescription, PromptToAdd, checkSecurity)
    End Function


    Public Function FormatCodeTableEntry(Plugin As Plugin, iCodeTableID As PIA_RECoreBB.ECodeTableNumbers, sValue As String) As String
        Dim sOriginalValue As String = sValue
        ' A table ID of zero or less, or a table with no short description length, returns sValue
        ' unchanged.
        If iCodeTableID > 0 AndAlso Plugin.CodeTableServer.ShortDescriptionLength(iCodeTableID) > 0 Then
            Dim bUseShort As Boolean = Plugin.UseShortDescription()
            ' Table 5049 always uses the short description, whatever the plugin setting is.
            If iCodeTableID = 5049 Then
                bUseShort = True
            End If

            Dim iEntryID As Integer
            ' Only values longer than the short length are looked up. For example, with a short
            ' length of 6, "Newsletter" (10 characters) is replaced by its entry's short
            ' description, while a value of 6 characters or fewer is kept as it is.
            If bUseShort AndAlso Len(sValue) > Plugin.CodeTableServer.ShortDescriptionLength(iCodeTableID) Then
                iEntryID = Plugin.CodeTableServer.GetTableEntryID(sValue, iCodeTableID, False)
                If iEntryID > 0 Then
                    sValue = Plugin.CodeTableServer.GetTableEntryShortDescription(iEntryID, 0, False)
                End If
            End If

            ' In long mode, or when the short lookup gave a blank, the code starts again from the
            ' original value and maps it to the long description. A value that matches no entry is
            ' returned as given.
            If Not bUseShort OrElse String.IsNullOrWhiteSpace(sValue) Then
                sValue = sOriginalValue
                iEntryID = Plugin.CodeTableServer.GetTableEntryID(sValue, iCodeTableID, False)
                If iEntryID > 0 Then
                    sValue = Plugin.CodeTableServer.GetTableEntryLongDescription(iEntryID, False)
                End If
            End If

            ' Upper-casing happens after the mapping, so the lookups above see the original case.
            If iCodeTableID = 5049 Then
                sValue = sValue.ToUpper()
            End If
        End If
        Return sValue
    End Function
End Module
