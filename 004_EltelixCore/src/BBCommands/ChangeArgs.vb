Namespace BBCommands
	''' <summary>
	''' Counts outstanding requests to flip away from _Logic. Value stays flipped until every
	''' request is undone. For example, with _Logic False, setting True twice gives level 2; it
	''' takes two sets of False to return Value to False. Setting _Logic's own value at level 0
	''' changes nothing.
	''' </summary>
	Public Class NestedBoolean
		Private _NestLevel As Integer
		Private _Logic As Boolean

		Public Property Value() As Boolean
			Get
				If _NestLevel = 0 Then
					Return _Logic
				Else
					Return Not _Logic
				End If
			End Get
			Set(ByVal Value As Boolean)
				If Value <> _Logic Then
					_NestLevel += 1
				ElseIf _NestLevel > 0 Then
					_NestLevel -= 1
				End If
			End Set
		End Property

		''' <summary>
		''' Returns true if setting the value property to NewValue will 
		''' change the state of this NestedBoolean object as viewed 
		''' from the outside world (ie object.Value).
		''' </summary>
		Public Function ValueWillCauseChange(ByVal NewValue As Boolean) As Boolean
			If NewValue <> _Logic Then
				' Only the first flip (level 0) or the last unwind (level 1) changes Value.
				Return (_NestLevel = 0)
			Else
				Return (_NestLevel = 1)
			End If
		End Function

		Public Sub New(ByVal Logic As Boolean)
			_Logic = Logic
		End Sub

		Public Sub New()
			_Logic = False
		End Sub
	End Class


	Public Class BBCommandStateChangeArgs
		Inherits System.EventArgs

		Private _OldProps As BBCommandProperties
		Private _NewProps As BBCommandProperties

		''' <summary>
		''' ID is not compared. Handler is compared by reference. ShortText may be Nothing, so it is
		''' null-checked; the other string fields are expected to be non-Nothing on the old values,
		''' because Equals is called on them.
		''' </summary>
		Public Overridable ReadOnly Property ChangesMade() As Boolean
			Get
				'	Have to do some comparison of properties here since this 
				'		property is overridable and may be implemented in a sub-class.

				With _OldProps
					If Not .Checked.Equals(_NewProps.Checked) Then Return True
					If Not .Enabled.Equals(_NewProps.Enabled) Then Return True
					If Not .Grouping.Equals(_NewProps.Grouping) Then Return True
					If Not .Handler Is _NewProps.Handler Then Return True
					If Not .ImageKey.Equals(_NewProps.ImageKey) Then Return True
					If Not .IsDefault.Equals(_NewProps.IsDefault) Then Return True
					If Not .Shortcut.Equals(_NewProps.Shortcut) Then Return True
					If Not .Text.Equals(_NewProps.Text) Then Return True
					If Not .Visible.Equals(_NewProps.Visible) Then Return True
					If Not .InfoText.Equals(_NewProps.InfoText) Then Return True

					If .ShortText IsNot Nothing Then
						If Not .ShortText.Equals(_NewProps.ShortText) Then Return True
					Else
						If _NewProps.ShortText IsNot Nothing Then Return True
					End If
				End With

				Return False
			End Get
		End Property

		Public ReadOnly Property OldValues() As BBCommandProperties
			Get
				Return _OldProps
			End Get
		End Property

		Public ReadOnly Property NewValues() As BBCommandProperties
			Get
				Return _NewProps
			End Get
		End Property

		Public Sub New(ByVal OldProps As BBCommandProperties, ByVal NewProps As BBCommandProperties)
			_OldProps = OldProps
			_NewProps = NewProps
		End Sub

	End Class


	Public Class BBCommandClickArgs
		Inherits System.EventArgs

		Private _ClickProcessed As Boolean

		Public Sub New()
		End Sub

		Public Property ClickProcessed() As Boolean
			Get
				Return _ClickProcessed
			End Get
			Set(ByVal Value As Boolean)
				' ClickProcessed can only go from False to True, so once any handler sets it, a
				' later handler cannot clear it.
				If Value = True Then
					_ClickProcessed = Value
				End If
			End Set
		End Property
	End Class


	Public Class BBCommandDetachArgs
		Inherits System.EventArgs

		Private _FromProvider As BBCommandProvider

		Public ReadOnly Property FromProvider() As BBCommandProvider
			Get
				Return _FromProvider
			End Get
		End Property

		Public Sub New(ByVal FromProvider As BBCommandProvider)
			_FromProvider = FromProvider
		End Sub
	End Class

	''' <summary>
	'''	Although this class is not marked as NotInheritable, it is isolated, ie, we don't throw 
	'''	events when property values change, so implementing sub-class'es will have to call interface
	'''	update methods to get interface classes to update themselves automatically.
	''' </summary>
	<Serializable()> _
	Public Class BBCommandProperties
		' USE PUBLIC MEMBERS FOR EASY USE WHEN STORAGE OF SETTINGS ETC REQUIRES VALUES AS STRINGS
		Public ID As String = ""
		Public Text As String = ""
		Public ImageKey As String = ""
		Public Grouping As String = ""
		Public Enabled As Boolean = True
		Public Visible As Boolean = True
		Public [Checked] As Boolean = False
		Public IsDefault As Boolean
		''' <summary>
		''' Handler is not serialized, so it is Nothing after deserialization.
		''' </summary>
		<NonSerialized()> Public Handler As EventHandler
		Public Shortcut As System.Windows.Forms.Shortcut
		Public InfoText As String = ""
		Public ShortText As String

		''' <summary>
		''' Copies every field. The copy shares the same Handler delegate.
		''' </summary>
		Public Function Clone() As BBCommandProperties
			Dim bcp As New BBCommandProperties

			With bcp
				.ID = Me.ID
				.Text = Me.Text
				.ImageKey = Me.ImageKey
				.Grouping = Me.Grouping
				.Enabled = Me.Enabled
				.Visible = Me.Visible
				.Checked = Me.Checked
				.IsDefault = Me.IsDefault
				.Handler = Me.Handler
				.ShortText = Me.ShortText
				.Shortcut = Me.Shortcut
				.InfoText = Me.InfoText
			End With

			Return bcp
		End Function

		''' <summary>Outputs a clone with the option to blank all values except ID and Handler.</summary>
		''' <param name="ResetValues">Indicates if we want all values (except ID and Handler) set to blank.</param>
		''' <returns>BBCommandProperties</returns>
		''' <remarks>If ResetValues is set to True, the returned BBCommandProperties has its values cleared as by Reset()</remarks>
		Public Function Clone(ByVal ResetValues As Boolean) As BBCommandProperties
			' Reset keeps ID and Handler.
			Dim cp As BBCommandProperties = Me.Clone

			If ResetValues Then
				cp.Reset()
			End If

			Return cp
		End Function

		''' <summary>Sets all BBCommandProperties, except ID and Handler, to blank values</summary>
		Friend Sub Reset()
			' initializing them all
			Text = ""
			' ShortText goes back to Nothing, its default. Enabled and Visible become False,
			' unlike their default of True.
			ShortText = Nothing
			ImageKey = ""
			Grouping = ""
			InfoText = ""
			Enabled = False
			Visible = False
			Checked = False
			IsDefault = False
			Shortcut = System.Windows.Forms.Shortcut.None
		End Sub
	End Class

End Namespace
