' Hosts a constituent transaction-editor control inside a dialog and copies the editor's results
' back to the caller. The caller sets the public properties first; on Load, LoadForm builds the
' control, hands it those settings and either runs it silently (auto-complete) or shows the form
' for manual editing. Whichever way the control ends, ControlClosing runs once, guarded by
' mbControlClosed. It copies the data provider, link state and resolve-and-continue result back
' when asked to, disposes the control and sets DialogResult. A user close also goes through
' ControlClosing, after DataProvider is first rebuilt from the control's old constituent data.
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.ConstitData
Imports LuminateOnlineREPluginUI.TransactionProcessor
Imports LuminateOnlineREPluginUI.CyneVik

<CLSCompliant(False)> _
Friend Class frm_ProfileEditor
  Inherits Form
  Implements ISupportsResolveAndContinue

	''' <summary>
	''' Holds the hosted editor until ControlClosing disposes it and sets it to Nothing.
	''' </summary>
	Private moCurrentTransactionEditor As ctrl_TransactionProcessor_Constituent

  Private _UpdateProperties As Boolean
  Private _AutoCompleteTransaction As Boolean

  ''' <summary>
  ''' When True, ControlClosing sets DialogResult to OK, which ends the dialog.
  ''' </summary>
  Private mbCloseMe As Boolean
  ''' <summary>
  ''' Set once the editor has been torn down, so later ControlClosing calls skip the teardown and
  ''' FormClosing keeps the results already copied.
  ''' </summary>
  Private mbControlClosed As Boolean

  Private _BypassRequiredFields As Boolean
	Private _Plugin As Plugin
	Private _TransactionType As BuiltinTransactionType

	Private _DataProvider As ConstituentDataProvider
	Private _Constituent As Eltelix.PIA.RE7.ConstitData.CRecord
	Private _ExplicitlyLinked As Boolean
	Private _AutoMatched As Boolean
	Private _ConstituentCodeID As Integer

  Public Property UpdateProperties() As Boolean
    Get
      Return _UpdateProperties
    End Get
    Set(ByVal value As Boolean)
      _UpdateProperties = value
    End Set
  End Property

  Public Property AutoCompleteTransaction() As Boolean
    Get
      Return _AutoCompleteTransaction
    End Get
    Set(ByVal value As Boolean)
      _AutoCompleteTransaction = value
    End Set
  End Property

  Public Property BypassRequiredFields() As Boolean
    Get
      Return _BypassRequiredFields
    End Get
    Set(ByVal value As Boolean)
      _BypassRequiredFields = value
    End Set
  End Property

	Public Property Plugin() As Plugin
		Get
			Return _Plugin
		End Get
		Set(ByVal value As Plugin)
			_Plugin = value
		End Set
	End Property

	Public Property TransactionType() As BuiltinTransactionType
		Get
			Return _TransactionType
		End Get
		Set(ByVal value As BuiltinTransactionType)
			_TransactionType = value
		End Set
	End Property

	Public Property DataProvider() As ConstituentDataProvider
		Get
			Return _DataProvider
		End Get
		Set(ByVal value As ConstituentDataProvider)
			_DataProvider = value
		End Set
	End Property

	Public Property Constituent() As Eltelix.PIA.RE7.ConstitData.CRecord
		Get
			Return _Constituent
		End Get
		Set(ByVal value As Eltelix.PIA.RE7.ConstitData.CRecord)
			_Constituent = value
		End Set
	End Property

	Public Property ExplicitlyLinked() As Boolean
		Get
			Return _ExplicitlyLinked
		End Get
		Set(ByVal value As Boolean)
			_ExplicitlyLinked = value
		End Set
	End Property

	Public Property AutoMatched() As Boolean
		Get
			Return _AutoMatched
		End Get
		Set(ByVal value As Boolean)
			_AutoMatched = value
		End Set
	End Property

	Public Property ConstituentCodeID() As Integer
		Get
			Return _ConstituentCodeID
		End Get
		Set(ByVal value As Integer)
			_ConstituentCodeID = value
		End Set
	End Property

  Public Property ResolveAndContinueDialogResult As EResolveAndContinueDialogResult Implements ISupportsResolveAndContinue.ResolveAndContinueDialogResult

  Public Property ResolveAndContinueFormDisplayMode As EResolveAndContinueFormDisplayMode Implements ISupportsResolveAndContinue.ResolveAndContinueFormDisplayMode

	Private Sub frm_TransactionProcessor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

		' A user close while the editor is still open discards its edits: DataProvider is rebuilt
		' from the editor's OldConstitData with the session's encryption key, and
		' ControlClosing(False) then skips copying the editor's provider.
		If e.CloseReason = CloseReason.UserClosing AndAlso Not mbControlClosed Then

		Dim reloenc = New RELOEncryption()
		Dim EncryptionKey As String = reloenc.GetEncryptionKey(Me.Plugin.SessionContext)
			DataProvider = New ConstituentDataProvider(moCurrentTransactionEditor.OldConstitData, EncryptionKey)
		End If

		ControlClosing(False)

  End Sub


  Private Sub frm_ProfileEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Me.LoadForm()
  End Sub

  Public Sub LoadForm()

    ' The form stays hidden during setup and becomes visible only in the manual-editing branch, so
    ' a successful auto-complete never shows it.
    Me.Visible = False
    mbCloseMe = True

    ' Create control.
    moCurrentTransactionEditor = New ctrl_TransactionProcessor_Constituent
    ' Takes the editor's design size before docking, because Fill would otherwise size the editor
    ' to the form.
    Me.Size = moCurrentTransactionEditor.Size

    ' Add control to form and make it dock to fill form.
    moCurrentTransactionEditor.Dock = DockStyle.Fill
    Me.Controls.Add(moCurrentTransactionEditor)

		' Assign plugin.
		With moCurrentTransactionEditor
			AddHandler moCurrentTransactionEditor.ControlClosing, AddressOf ControlClosing
			.Plugin = Me.Plugin
			.TransactionType = Me.TransactionType
			.DataProvider = Me.DataProvider
			' The editor gets the same incoming provider as its pre-update reference.
			.PreProfileUpdateDataProvider = .DataProvider
			.Constituent = Me.Constituent
			.AutoMatched = Me.AutoMatched
			.BypassRequiredFields = Me.BypassRequiredFields
			.ConstituentCodeID = Me.ConstituentCodeID
    End With

    If TypeOf moCurrentTransactionEditor Is ISupportsResolveAndContinue Then
      DirectCast(moCurrentTransactionEditor, ISupportsResolveAndContinue).ResolveAndContinueFormDisplayMode = ResolveAndContinueFormDisplayMode
    End If


    With moCurrentTransactionEditor
      .LoadForm()
    End With

		' The editor may raise ControlClosing during its own LoadForm; if it did, the form is
		' already finished and nothing more runs.
		If mbControlClosed = False Then

      ' New transaction editor form... try to pass info.
      If Me.AutoCompleteTransaction = True Then
        ' If auto-complete fails, the editor is discarded and built again for manual editing. The
        ' handler is removed first, so the discarded editor cannot raise ControlClosing on this
        ' form. Clearing AutoCompleteTransaction sends the nested LoadForm into the visible
        ' branch, so the recursion goes only one level deep.
        If moCurrentTransactionEditor.AutoCompleteTransaction() = False Then
          mbCloseMe = False
          RemoveHandler moCurrentTransactionEditor.ControlClosing, AddressOf ControlClosing
          moCurrentTransactionEditor.ReleaseForm()
          Me.Controls.Clear()
          moCurrentTransactionEditor.Dispose()
          Me.AutoCompleteTransaction = False
          Me.LoadForm()
        Else
          mbCloseMe = True
          ' Success closes at once and copies the editor's results back.
          Me.ControlClosing(True)
        End If

      Else
        Me.Visible = True
        Me.StartPosition = FormStartPosition.WindowsDefaultLocation
        Me.WindowState = FormWindowState.Normal
      End If

    End If
  End Sub

	Private Sub ControlClosing(ByVal UpdateProperties As Boolean)

		If mbControlClosed = False Then

			If Not (moCurrentTransactionEditor Is Nothing) Then
				RemoveHandler moCurrentTransactionEditor.ControlClosing, AddressOf ControlClosing

				With (moCurrentTransactionEditor)
          If UpdateProperties Then

            DataProvider = .DataProvider()

            ' Val reads the leading number of the system-id field, and non-numeric text gives 0.
            ' For example, "42" on a record that was not auto-matched gives ExplicitlyLinked =
            ' True; "42" with AutoMatched gives False.
            If Val(DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId)) > 0 AndAlso Not moCurrentTransactionEditor.AutoMatched Then
              ExplicitlyLinked = True
            Else
              ExplicitlyLinked = False
            End If

            If TypeOf moCurrentTransactionEditor Is ISupportsResolveAndContinue Then
              ResolveAndContinueDialogResult = DirectCast(moCurrentTransactionEditor, ISupportsResolveAndContinue).ResolveAndContinueDialogResult
            End If

          End If

					' The editor is released, removed and disposed before mbControlClosed is set,
					' so it cannot call back into this form afterwards.
					.ReleaseForm()
				End With
				Me.Controls.Remove(moCurrentTransactionEditor)
				moCurrentTransactionEditor.Dispose()
				moCurrentTransactionEditor = Nothing
			End If

      mbControlClosed = True
      Me.UpdateProperties = UpdateProperties

    End If

    ' This sits outside the guard, so a repeated call still sets DialogResult to OK whenever
    ' mbCloseMe is True.
    If mbCloseMe Then
      Me.DialogResult = DialogResult.OK
    End If


  End Sub

End Class
