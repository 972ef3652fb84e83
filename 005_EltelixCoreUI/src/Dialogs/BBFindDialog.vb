' Presents a modal find form that edits the criteria held by a BBSearchObject and asks that object
' to run the search. On load the controls are filled from the object. On each Find click the
' control values are copied back into it, the typed text is moved to the top of the history list,
' and the object's Find is called. A reset flag is raised on load and whenever any criterion
' changes, and it tells Find whether a new search should start.
Imports System.ComponentModel

Namespace Dialogs
	Public Class BBFindDialog
		Inherits System.Windows.Forms.Form

        REM ----- Constants
		Private Const MAX_HISTORY	As Integer = 7
		REM ----- Variables
        Private moSearchObject As BBSearchObject
        ''' <summary>
        ''' True means the next Find call is a new search; it is lowered after every Find click.
        ''' </summary>
        Private mbResetSearch As Boolean
        ''' <summary>
        ''' Caption for the "not found" message box, supplied by the caller.
        ''' </summary>
        Private msMsgBoxCaption As String
        REM -------------------------------------------------------------------------------------------
        REM
        REM  Constructor
        REM
        REM -------------------------------------------------------------------------------------------
        Public Sub New(ByVal oSearchObject As BBSearchObject, ByVal sMsgBoxCaption As String)

            Me.moSearchObject = oSearchObject
            Me.msMsgBoxCaption = sMsgBoxCaption

            '-- Call Windows Form Designer generated code
            Me.InitializeComponent()

        End Sub
        REM -------------------------------------------------------------------------------------------
        REM
        REM  Implementation
        REM
        REM -------------------------------------------------------------------------------------------
        Private Sub BBFindDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim	sCol As String

			' Item order must line up with the numeric values of EFindFieldOptions, because the
			' index is assigned straight from FindOption here and read back into it in
			' UpdateSearchObject.
			With cboMatch
                .Items.Add("Any Part of Field")
                .Items.Add("Whole Field")
                .Items.Add("Start of Field")
                .SelectedIndex = Me.moSearchObject.FindOption
			End With

			' As with the match list, item order must follow the numeric values of
			' EFindFieldDirection.
			With cboSearchDirection
                .Items.Add("Up")
                .Items.Add("Down")
                .Items.Add("All")
                .SelectedIndex = Me.moSearchObject.SearchDirection
			End With

			With cboLookIn
                For Each sCol In Me.moSearchObject.SearchColumns
                    .Items.Add(sCol)
                Next
                ' A stored column is applied only when it lies inside the list: with three
                ' columns, SearchColumn 5 needs Count >= 6, fails, and the next check selects
                ' column 0; the initial -1 also falls through to column 0.
                If (Me.moSearchObject.SearchColumn > -1 AndAlso _
                   .Items.Count >= (Me.moSearchObject.SearchColumn + 1)) Then
                    .SelectedIndex = Me.moSearchObject.SearchColumn
                End If
                If .SelectedIndex = -1 Then
                    .SelectedIndex = 0 'on form load, select the first column in the list
                End If
            End With

            'set up find what combo
            Me.cboFind.Text = Me.moSearchObject.FindWhat
            Me.chkMatchCase.Checked = Me.moSearchObject.MatchCase
			' Find stays disabled until text is present; cboFind_TextChanged keeps this in step
			' afterwards.
			Me.cmdFind.Enabled = (Me.cboFind.Text.Length > 0)

			' Set last so the first click starts a new search even if filling the controls above
			' fired the change handlers.
			Me.mbResetSearch = True
		End Sub

		Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
            Me.UpdateSearchObject()
            Me.UpdateFindHistory()

            ' The flag is passed before it is cleared, so only the first click after a change
            ' passes True; later clicks pass False until a criterion changes again.
            If Not Me.moSearchObject.Find(Me.mbResetSearch) Then
                MsgBox("The search item was not found.", vbInformation, Me.msMsgBoxCaption)
            End If
            Me.mbResetSearch = False
		End Sub

		Private Sub UpdateSearchObject()
			With Me.moSearchObject
				.FindWhat = Me.cboFind.Text
				.FindOption = Me.cboMatch.SelectedIndex
				.MatchCase = Me.chkMatchCase.Checked
				.SearchDirection = Me.cboSearchDirection.SelectedIndex
                .SearchColumn = Me.cboLookIn.SelectedIndex
			End With
		End Sub

        ''' <summary>
        ''' Puts newly typed text first and keeps up to MAX_HISTORY earlier entries under it,
        ''' dropping the rest; text already in the list changes nothing. With items X, A-G and new
        ''' text Y, only X through F are copied, so the list becomes Y, X, A-F.
        ''' </summary>
        Private Sub UpdateFindHistory()
            Dim oHistory As New ArrayList
            Dim sItem As String
            With Me.cboFind
                If Not .Items.Contains(.Text) Then
                    For Each sItem In .Items
                        oHistory.Add(sItem)
                        If oHistory.Count = MAX_HISTORY Then Exit For
                    Next

                    ' The copy is needed because the items are cleared before the new text is
                    ' placed first.
                    With .Items
                        .Clear()
                        .Add(Me.cboFind.Text)
                        For Each sItem In oHistory
                            .Add(sItem)
                        Next
                    End With
                End If
            End With
        End Sub

        Private Sub cboFind_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFind.TextChanged
            If (Me.cboFind.Text.Length > 0) Then
                Me.cmdFind.Enabled = True
            Else
                Me.cmdFind.Enabled = False
            End If
            ' Any change to the text makes the next click start a new search.
            Me.mbResetSearch = True
        End Sub

        ''' <summary>
        ''' These selection and check handlers all just raise the reset flag, so changing any
        ''' criterion makes the next click a new search.
        ''' </summary>
        Private Sub cboLookIn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLookIn.SelectedIndexChanged
            Me.mbResetSearch = True
        End Sub

        Private Sub cboMatch_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMatch.SelectedIndexChanged
            Me.mbResetSearch = True
        End Sub

        Private Sub cboSearchDirection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSearchDirection.SelectedIndexChanged
            Me.mbResetSearch = True
        End Sub

        Private Sub chkMatchCase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMatchCase.CheckedChanged
            Me.mbResetSearch = True
        End Sub

    End Class
End Namespace
