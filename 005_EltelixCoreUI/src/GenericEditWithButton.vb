''' <summary>
''' A labelled text field with a toolbar button beside it. Most properties read and write the label,
''' text box or button item directly, and only the image key is kept here. Pressing F7 in the text
''' box and clicking the button both go through ShowOpenFileDialog, which only raises ButtonClicked
''' for the host to handle. Text changes and leaving the field are raised again as ValueChanged and
''' ValueLeave. The Layout handler places all three children by hand, and the text box's height sets
''' the control's own height.
''' </summary>
Public Class GenericEditWithButton
	Inherits System.Windows.Forms.UserControl

	Public Sub New()
		MyBase.New()

		InitializeComponent()
	End Sub

#Region " Private Members "

	''' <summary>
	''' Kept because the button item stores only the image looked up from this key, not the key
	''' itself.
	''' </summary>
	Private msImageKey As String

#End Region



#Region " Events "

	''' <summary>
	''' The sender is replaced by this control, so ButtonClicked handlers see the same sender
	''' whether F7 or the button fired it.
	''' </summary>
	Private Sub ShowOpenFileDialog(ByVal sender As System.Object, ByVal e As System.EventArgs)
		RaiseEvent ButtonClicked(Me, e)
	End Sub

	Public Event ButtonClicked(ByVal Sender As Object, ByVal e As System.EventArgs)

	Private Sub txtFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFile.KeyDown

		' F7 is the keyboard route to the same ButtonClicked event that the button raises.
		If e.KeyCode = Keys.F7 Then
			ShowOpenFileDialog(sender, e)
		End If

	End Sub

	Public Property MaxLength() As Integer
		Get
			Return txtFile.MaxLength
		End Get
		Set(ByVal Value As Integer)
			txtFile.MaxLength = Value
		End Set
	End Property

	<System.ComponentModel.Browsable(True)> _
	Public Property LabelText() As String
		Get
			Return lblOpen.Text
		End Get
		Set(ByVal Val As String)
			lblOpen.Text = Val
		End Set
	End Property

	Public Property LabelWidth() As Integer
		Get
			Return lblOpen.Width
		End Get
		Set(ByVal Val As Integer)
			lblOpen.Width = Val
		End Set
	End Property

	' <summary>
	' This property sets an image displayed on the OpenFile control's toolbar
	' button.  It must be called before the display image for the toolbar items
	' which was initialized in their constructors will be visible.
	' </summary>
	<System.ComponentModel.Browsable(True)> _
	Public Property ButtonImageKey() As String
		Get
			Return msImageKey
		End Get
		Set(ByVal Val As String)
			msImageKey = Val
			' The image is looked up again each time the key is set, so setting a new key swaps
			' the button image at once.
			tbiShowDialog.Image = Eltelix.CoreUI.DrawingResources.ResourceImages.GetImage(msImageKey, False)
		End Set
	End Property

	<System.ComponentModel.Browsable(True)> _
	Public Property ButtonText() As String
		Get
			Return tbiShowDialog.Text
		End Get
		Set(ByVal Value As String)
			tbiShowDialog.Text = Value
		End Set
	End Property

	<System.ComponentModel.Browsable(True)> _
	Public Property ButtonTip() As String
		Get
			Return tbiShowDialog.ToolTipText
		End Get
		Set(ByVal Value As String)
			tbiShowDialog.ToolTipText = Value
		End Set
	End Property

	<System.ComponentModel.Browsable(True), System.ComponentModel.DefaultValue(False)> _
	Public Property ValueFieldIsLocked() As Boolean
		Get
			Return txtFile.ReadOnly
		End Get
		Set(ByVal Value As Boolean)
			txtFile.ReadOnly = Value
		End Set
	End Property

	''' <summary>
	''' Value and Text both map to txtFile.Text, so setting either one raises ValueChanged through
	''' TextChanged.
	''' </summary>
	Public Property Value() As String
		Get
			Return txtFile.Text
		End Get
		Set(ByVal Value As String)
			txtFile.Text = Value
		End Set
	End Property

	Public Overrides Property Text() As String
		Get
			Return txtFile.Text
		End Get
		Set(ByVal Value As String)
			txtFile.Text = Value
		End Set
	End Property

	Public Event ValueChanged(ByVal Sender As Object, ByVal e As System.EventArgs)

	Private Sub txtFile_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile.GotFocus
		' A read-only field keeps the caret where it lands instead of selecting all of its text.
		If Not txtFile.ReadOnly Then
			txtFile.SelectAll()
		End If
	End Sub

	Private Sub txtFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile.TextChanged
		' The text box, not this control, is passed as sender, unlike ButtonClicked.
		RaiseEvent ValueChanged(sender, e)
	End Sub

	Public Event ValueLeave(ByVal Sender As Object, ByVal e As System.EventArgs)

	Private Sub txtFile_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile.Leave
		RaiseEvent ValueLeave(sender, e)
	End Sub

	Private Sub SetupContextMenu()
		Dim ComMenu As Eltelix.CoreUI.BBComHandlers.EditComMenu

		ComMenu = New Eltelix.CoreUI.BBComHandlers.EditComMenu(Me)
		' This runs on Load, not in the constructor, and the menu handler is given this control as
		' its owner.
		txtFile.ContextMenu = New Eltelix.CoreUI.BBComHandlers.BBComContextMenu(ComMenu, "EDITCOMMENU")
	End Sub

	Private Sub OpenFile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		SetupContextMenu()
	End Sub

#End Region

	Private Sub OpenFile_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
		'Verify that all controls have been added
		If Me.Controls.Count <> 3 Then
			' Layout can fire before the label, text box and button are all added, so placement
			' waits until exactly three children exist.
			Exit Sub
		End If
		Me.SuspendLayout()

		'Set button dimensions
		Me.tbiShowDialog.FixedSize = New Size(24, Me.Height)

		lblOpen.Location = New Point(0, 3)

		Dim miEditLeft As Integer = lblOpen.Bounds.Right
		If lblOpen.Width > 0 Then
			miEditLeft += 2
		End If
		' Width 200 with a 60-wide label: the edit left is 60 + 2 = 62, the width is 200 - (62 + 2
		' + 24) = 112, and the button starts at 176, leaving a 2-pixel gap.
		Dim miEditWidth As Integer = Me.Width - (miEditLeft + 2 + 24)
		If miEditWidth < 0 Then
			miEditWidth = 0
		End If
		txtFile.Bounds = New Rectangle(miEditLeft, 0, miEditWidth, Me.Height)

		' The button is pinned to the right edge and is 24 pixels wide, matching its FixedSize.
		tbiShowDialog.Location = New Point(Me.Width - 24, 0)

		Me.ResumeLayout()

	End Sub

	Private Sub txtFile_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile.SizeChanged
		' If the text box settles on a different height, the control adopts it, so the next layout
		' keeps the two equal.
		If Me.txtFile.Height <> Me.Height Then
			Me.Height = txtFile.Height
		End If
	End Sub

	Private Sub tbiShowDialog_ButtonClick(ByVal sender As Object, ByVal args As System.EventArgs) Handles tbiShowDialog.ButtonClick
		ShowOpenFileDialog(sender, args)
	End Sub

	Private Sub txtFile_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtFile.MouseDown
		Try
			' Giving the field focus on a click lets the GotFocus handler select its text. Any
			' exception from Focus is ignored.
			If txtFile.CanFocus AndAlso Not txtFile.Focused Then
				txtFile.Focus()
			End If
		Catch
		End Try
	End Sub
End Class
