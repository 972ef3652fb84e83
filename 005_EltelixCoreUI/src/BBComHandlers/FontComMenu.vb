' Offers font selection as three command categories: installed font families, a fixed list of
' sizes, and bold, italic and underline toggles. It also tracks one active font. RefreshFontList
' builds the commands, and each command's click handler derives a new family, size or style from
' ActiveFont and passes it to SetFontCharacteristics. That method builds the font, fits the style
' to what the family supports through ValidateStyle, stores the font through the ActiveFont setter
' and raises FontChanged when the result differs. Every change of ActiveFont runs UpdateCommands,
' which moves the check marks to the entries matching the new font and enables the style toggles
' according to what the family supports.
Imports Eltelix.Core.BBCommands

Namespace BBComHandlers

Public Class FontComMenu
    Inherits BBCommandProvider
#Region "fonts"
	''' <summary>
	''' Command subclass that carries the font its menu entry is drawn in.
	''' </summary>
	Public Class BBFontCommand
		Inherits BBCommand

		''' <summary>
		''' Serialization constructor, passed straight to the base.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Public Sub New(ByVal ID As String, ByVal Text As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Checked As Boolean, ByVal Grouping As String, ByVal ImageKey As String, ByVal IsDefault As Boolean, ByVal Shortcut As System.Windows.Forms.Shortcut, ByVal ClickHandler As System.EventHandler)
			MyBase.New(ID, Text, Enabled, Visible, Checked, Grouping, ImageKey, IsDefault, Shortcut, ClickHandler)
		End Sub

		''' <summary>
		''' The shorter overloads chain down to the full constructor and fill omitted arguments with
		''' defaults: enabled, visible, unchecked, no grouping or image key, not default, and
		''' Shortcut.None.
		''' </summary>
		Public Sub New(ByVal ID As String, ByVal Text As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Checked As Boolean, ByVal Grouping As String, ByVal ImageKey As String, ByVal IsDefault As Boolean, ByVal ClickHandler As System.EventHandler)
			MyClass.New(ID, Text, Enabled, Visible, Checked, Grouping, ImageKey, IsDefault, System.Windows.Forms.Shortcut.None, ClickHandler)
		End Sub

		Public Sub New(ByVal ID As String, ByVal Text As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Checked As Boolean, ByVal Grouping As String, ByVal ImageKey As String, ByVal ClickHandler As System.EventHandler)
			MyClass.New(ID, Text, Enabled, Visible, Checked, Grouping, ImageKey, False, System.Windows.Forms.Shortcut.None, ClickHandler)
		End Sub

		Public Sub New(ByVal ID As String, ByVal Text As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Checked As Boolean, ByVal Grouping As String, ByVal ClickHandler As System.EventHandler)
			MyClass.New(ID, Text, Enabled, Visible, Checked, Grouping, "", False, System.Windows.Forms.Shortcut.None, ClickHandler)
		End Sub

		Public Sub New(ByVal ID As String, ByVal Text As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Checked As Boolean, ByVal ClickHandler As System.EventHandler)
			MyClass.New(ID, Text, Enabled, Visible, Checked, "", "", False, System.Windows.Forms.Shortcut.None, ClickHandler)
		End Sub

		Public Sub New(ByVal ID As String, ByVal Text As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal ClickHandler As System.EventHandler)
			MyClass.New(ID, Text, Enabled, Visible, False, "", "", False, System.Windows.Forms.Shortcut.None, ClickHandler)
		End Sub

		Public Sub New(ByVal ID As String, ByVal Text As String, ByVal Enabled As Boolean, ByVal ClickHandler As System.EventHandler)
			MyClass.New(ID, Text, Enabled, True, False, "", "", False, System.Windows.Forms.Shortcut.None, ClickHandler)
		End Sub

		Public Sub New(ByVal ID As String, ByVal Text As String, ByVal ClickHandler As System.EventHandler)
			MyClass.New(ID, Text, True, True, False, "", "", False, System.Windows.Forms.Shortcut.None, ClickHandler)
		End Sub

		Public Sub New(ByVal ID As String, ByVal ClickHandler As System.EventHandler)
			MyClass.New(ID, "", True, True, False, "", "", False, System.Windows.Forms.Shortcut.None, ClickHandler)
		End Sub

		''' <summary>
		''' Set by RefreshFontList; commands whose font could not be created are left out of their
		''' category.
		''' </summary>
		Private mfont As System.Drawing.Font
		Public Property Font() As System.Drawing.Font
			Get
				Return mfont
			End Get
			Set(ByVal Value As System.Drawing.Font)
				mfont = Value
			End Set
		End Property

	End Class

	''' <summary>
	''' Fixed category keys under which the family, size and style lists are stored.
	''' </summary>
	Public Shared Function FontListCategory() As String
		Return "FONTLISTCAT"
	End Function
	Public Shared Function FontSizeCategory() As String
		Return "FONTSIZECAT"
	End Function
	Public Shared Function FontCharacteristics() As String
		Return "FONTCHARCAT"
	End Function
	Public Delegate Sub FontChangedEventHandler(ByVal sender As Object, ByVal args As EventArgs)
	Public Event FontChanged As FontChangedEventHandler

	''' <summary>
	''' The family name comes from the clicked command's Text, which RefreshFontList sets to the
	''' family name, while size and style are carried over from the active font; clicks do nothing
	''' when there is no active font.
	''' </summary>
	Private Sub HandleFontFamily(ByVal sender As Object, ByVal args As System.EventArgs)
		If Not sender Is Nothing Then
			If ActiveFont Is Nothing Then Return
			SetFontCharacteristics(New System.Drawing.FontFamily(CType(sender, BBCommand).Text), ActiveFont.Size, ActiveFont.Style)
		End If
	End Sub

	''' <summary>
	''' ID prefixes and grouping names. A command ID is the prefix followed by the upper-cased
	''' family name, the formatted size or the FontStyle name, and UpdateCommands rebuilds the same
	''' IDs to find the entries.
	''' </summary>
	Private Const FONTFAMILIES As String = "FONTS"
	Private Const FONTSIZES As String = "FONTSZS"
	Private Const FONTSTYLES As String = "FONTSTYLES"

	Private Sub HandleFontSize(ByVal sender As Object, ByVal args As System.EventArgs)
		If Not sender Is Nothing Then
			If ActiveFont Is Nothing Then Return
			' The size is parsed from the command ID after the prefix; for example, "FONTSZS12"
			' loses its 7-character prefix and yields 12.0.
			SetFontCharacteristics(ActiveFont.FontFamily, CType(CType(sender, BBCommand).ID.Substring(Len(FONTSIZES)), Single), ActiveFont.Style)
		End If
	End Sub

	Private Sub HandleFontBold(ByVal sender As Object, ByVal args As System.EventArgs)
		If Not sender Is Nothing Then
			If ActiveFont Is Nothing Then Return
			Dim f As System.Drawing.FontStyle = ActiveFont.Style
			' Toggle: a flag that is set is cleared with Xor, and a flag that is unset is added
			' with Or, so Bold|Italic with Bold clicked becomes Italic.
			If (f And FontStyle.Bold) Then
				f = f Xor FontStyle.Bold
			Else
				f = f Or FontStyle.Bold
			End If
			SetFontCharacteristics(ActiveFont.FontFamily, ActiveFont.Size, f)
		End If
	End Sub
	Private Sub HandleFontItalic(ByVal sender As Object, ByVal args As System.EventArgs)
		If Not sender Is Nothing Then
			If ActiveFont Is Nothing Then Return
			Dim f As System.Drawing.FontStyle = ActiveFont.Style
			If (f And FontStyle.Italic) Then
				f = f Xor FontStyle.Italic
			Else
				f = f Or FontStyle.Italic
			End If
			SetFontCharacteristics(ActiveFont.FontFamily, ActiveFont.Size, f)
		End If
	End Sub
	Private Sub HandleFontUnderline(ByVal sender As Object, ByVal args As System.EventArgs)
		If Not sender Is Nothing Then
			If ActiveFont Is Nothing Then Return
			Dim f As System.Drawing.FontStyle = ActiveFont.Style
			If (f And FontStyle.Underline) Then
				f = f Xor FontStyle.Underline
			Else
				f = f Or FontStyle.Underline
			End If
			SetFontCharacteristics(ActiveFont.FontFamily, ActiveFont.Size, f)
		End If
	End Sub

	Public Sub RefreshFontList()
		' Notifications stay suspended for the whole rebuild so that listeners never see a partly
		' built list.
		SuspendNotifications = True
		ClearCommands()
		' The system menu font supplies the size and unit for every preview font.
		Dim f As System.Drawing.Font = System.Windows.Forms.SystemInformation.MenuFont
		Dim fntcmd As BBFontCommand
		With Me
			Dim bcc As BBCommandCategory = .Category(FontListCategory())
			Dim ffam As System.Drawing.FontFamily
			For Each ffam In System.Drawing.FontFamily.Families
				fntcmd = New BBFontCommand(FONTFAMILIES & ffam.Name.ToUpper, ffam.Name, True, True, False, FONTFAMILIES, "NONE", False, System.Windows.Forms.Shortcut.None, AddressOf HandleFontFamily)
				Try
					' Each family is previewed in its own face, and ValidateStyle swaps Regular
					' for a style the family actually has. If the font still cannot be built, the
					' exception is swallowed, Font stays Nothing and the family is skipped.
					fntcmd.Font = New System.Drawing.Font(ffam, f.Size, ValidateStyle(ffam, FontStyle.Regular), f.Unit)
				Catch
				End Try
				If Not fntcmd.Font Is Nothing Then bcc.Add(fntcmd)
			Next
			bcc = Nothing
		End With
		With Me
			Dim bcc As BBCommandCategory = .Category(FontSizeCategory())
			' "###.##" formats 8 as "8" and 72 as "72", which gives IDs such as "FONTSZS8".
			Dim sz() As Single = {8.0!, 9.0!, 10.0!, 11.0!, 12.0!, 14.0!, 16.0!, 18.0!, 20.0!, 22.0!, 24.0!, 26.0!, 28.0!, 36.0!, 48.0!, 72.0!}
			Dim s As Single
			Dim st As String
			For Each s In sz
				st = s.ToString("###.##")
				fntcmd = New BBFontCommand(FONTSIZES & st, st, True, True, False, FONTSIZES, "NONE", False, System.Windows.Forms.Shortcut.None, AddressOf HandleFontSize)
				Try
					' Every size entry is drawn in the menu font at the menu size, not at its own
					' size.
					fntcmd.Font = New Font(f.FontFamily, f.Size, ValidateStyle(f.FontFamily, FontStyle.Regular), f.Unit)
				Catch
				End Try
				If Not fntcmd.Font Is Nothing Then bcc.Add(fntcmd)
			Next
			bcc = Nothing
		End With
		With Me
			' Each style toggle is previewed in the menu font with its own style applied.
			Dim bcc As BBCommandCategory = .Category(FontCharacteristics)
			fntcmd = New BBFontCommand(FONTSTYLES & System.Drawing.FontStyle.Bold.ToString, "Bold", True, True, False, FONTSTYLES, "BOLD", False, System.Windows.Forms.Shortcut.None, AddressOf HandleFontBold)
			Try
				fntcmd.Font = New Font(f.FontFamily, f.Size, ValidateStyle(f.FontFamily, FontStyle.Bold), f.Unit)
			Catch
			End Try
			If Not fntcmd.Font Is Nothing Then bcc.Add(fntcmd)

			fntcmd = New BBFontCommand(FONTSTYLES & System.Drawing.FontStyle.Italic.ToString, "Italic", True, True, False, FONTSTYLES, "ITALICS", False, System.Windows.Forms.Shortcut.None, AddressOf HandleFontItalic)
			Try
				fntcmd.Font = New Font(f.FontFamily, f.Size, ValidateStyle(f.FontFamily, FontStyle.Italic), f.Unit)
			Catch
			End Try
			If Not fntcmd.Font Is Nothing Then bcc.Add(fntcmd)

			fntcmd = New BBFontCommand(FONTSTYLES & FontStyle.Underline.ToString, "Underline", True, True, False, FONTSTYLES, "UNDERLINE", False, System.Windows.Forms.Shortcut.None, AddressOf HandleFontUnderline)
			Try
				fntcmd.Font = New Font(f.FontFamily, f.Size, ValidateStyle(f.FontFamily, FontStyle.Underline), f.Unit)
			Catch
			End Try
			If Not fntcmd.Font Is Nothing Then bcc.Add(fntcmd)

			bcc = Nothing
		End With
		' Marks the entries that match the current active font now that the lists exist.
		Me.UpdateCommands()
		Me.SuspendNotifications = False
	End Sub
	Public Sub New()
		MyBase.New("")
		RefreshFontList()
	End Sub

	Public ReadOnly Property Self() As FontComMenu
		Get
			Return Me
		End Get
	End Property
	''' <summary>
	''' A size of zero or below is replaced with 8, and the font is always built in points.
	''' Disposing the temporary font at the end of the Using block is fine because the ActiveFont
	''' setter keeps its own clone.
	''' </summary>
	Private Sub SetFontCharacteristics(ByVal fam As System.Drawing.FontFamily, ByVal sz As Single, ByVal style As FontStyle)
		Dim oldActiveFont As Font = Me.ActiveFont
		If sz <= 0! Then sz = 8.0!
		Try
			Using nf As New Font(fam, sz, ValidateStyle(fam, style), System.Drawing.GraphicsUnit.Point)
				ActiveFont = nf
			End Using
		Catch
			' If the font cannot be built, the previous font is assigned back, and the setter
			' treats that as no change.
			ActiveFont = oldActiveFont
		End Try
		' FontChanged is raised only when the result differs by Font.Equals, so clicking the entry
		' for the current family raises nothing.
		If Not ActiveFont.Equals(oldActiveFont) Then
			RaiseEvent FontChanged(Me, New EventArgs)
		End If
	End Sub
	''' <summary>
	''' Drops each requested flag the family lacks. If the remaining combination is still
	''' unavailable, it returns the first of Italic, Bold or Underline that the family has, and
	''' otherwise Strikeout. For example, Bold|Italic on a family that has bold and italic faces but
	''' no bold italic face keeps both flags, fails the combined check and returns Italic. A null
	''' family returns the style unchanged.
	''' </summary>
	Private Function ValidateStyle(ByVal Fam As System.Drawing.FontFamily, ByVal Style As FontStyle) As FontStyle
		If Fam Is Nothing Then Return Style
		If (Style And FontStyle.Bold) Then
			If Not Fam.IsStyleAvailable(FontStyle.Bold) Then
				Style = Style Xor FontStyle.Bold
			End If
		End If
		If (Style And FontStyle.Italic) Then
			If Not Fam.IsStyleAvailable(FontStyle.Italic) Then
				Style = Style Xor FontStyle.Italic
			End If
		End If
		If (Style And FontStyle.Underline) Then
			If Not Fam.IsStyleAvailable(FontStyle.Underline) Then
				Style = Style Xor FontStyle.Underline
			End If
		End If
		If (Style And FontStyle.Strikeout) Then
			If Not Fam.IsStyleAvailable(FontStyle.Strikeout) Then
				Style = Style Xor FontStyle.Strikeout
			End If
		End If

		If Not Fam.IsStyleAvailable(Style) Then
			If (Fam.IsStyleAvailable(FontStyle.Italic)) Then
				Return FontStyle.Italic
			ElseIf (Fam.IsStyleAvailable(FontStyle.Bold)) Then
				Return FontStyle.Bold
			ElseIf (Fam.IsStyleAvailable(FontStyle.Underline)) Then
				Return FontStyle.Underline
			Else
				Return FontStyle.Strikeout
			End If
		End If
		Return Style
	End Function
	Private mactivefont As System.Drawing.Font
	Public Property ActiveFont() As System.Drawing.Font
		Get
			' The first read while unset creates an 8-point generic sans-serif font. The field is
			' assigned before UpdateCommands runs, so when UpdateCommands reads ActiveFont it gets
			' this font instead of re-entering the creation.
			If mactivefont Is Nothing Then
				Try
					mactivefont = New System.Drawing.Font(FontFamily.GenericSansSerif, 8.0!, FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
					UpdateCommands()
				Catch
				End Try
			End If
			Return mactivefont
		End Get
		Set(ByVal Value As System.Drawing.Font)
			' Nothing disposes and clears the held font. A different font disposes the old one and
			' stores a clone, so the caller keeps ownership of the font it passed. An equal font
			' changes nothing. Every actual change refreshes the commands.
			If Value Is Nothing Then
				If Not mactivefont Is Nothing Then
					mactivefont.Dispose()
					mactivefont = Nothing
					UpdateCommands()
				End If
			ElseIf Not Value.Equals(mactivefont) Then
				If Not mactivefont Is Nothing Then mactivefont.Dispose()
				mactivefont = CType(Value.Clone, Font)
				UpdateCommands()
			End If
		End Set
	End Property

	''' <summary>
	''' The family, size and style last marked by UpdateCommands, used to uncheck the old entries on
	''' the next update.
	''' </summary>
	Private mActiveFontFamily As System.Drawing.FontFamily
	Private mActiveFontSize As Single
	Private mActiveStyle As System.Drawing.FontStyle

	Private Sub UpdateCommands()
		Dim fam As System.Drawing.FontFamily
		Dim sz As Single
		Dim sty As System.Drawing.FontStyle
		If Not ActiveFont Is Nothing Then
			fam = ActiveFont.FontFamily
			sz = ActiveFont.Size
			sty = ActiveFont.Style
		End If
		SuspendNotifications = True
		' The previous family and size entries are unchecked before the new ones are checked, so
		' only the entries for the current font stay checked.
		If mActiveFontFamily IsNot Nothing AndAlso IDExists(FONTFAMILIES & mActiveFontFamily.Name.ToUpper) Then
			Item(FONTFAMILIES & mActiveFontFamily.Name.ToUpper).Checked = False
		End If
		If fam IsNot Nothing AndAlso IDExists(FONTFAMILIES & fam.Name.ToUpper) Then
			Item(FONTFAMILIES & fam.Name.ToUpper).Checked = True
		End If
		mActiveFontFamily = fam

		If IDExists(FONTSIZES & mActiveFontSize.ToString("###.##")) Then
			Item(FONTSIZES & mActiveFontSize.ToString("###.##")).Checked = False
		End If
		If IDExists(FONTSIZES & sz.ToString("###.##")) Then
			Item(FONTSIZES & sz.ToString("###.##")).Checked = True
		End If
		mActiveFontSize = sz

		' Each style toggle shows whether the active style has that flag, and it is enabled
		' according to whether the active family offers that style.
		If IDExists(FONTSTYLES & FontStyle.Bold.ToString) Then
			With Item(FONTSTYLES & FontStyle.Bold.ToString)
				.Checked = CBool(sty And FontStyle.Bold)
				.Enabled = mActiveFontFamily.IsStyleAvailable(System.Drawing.FontStyle.Bold)
			End With
		End If

		If IDExists(FONTSTYLES & FontStyle.Italic.ToString) Then
			With Item(FONTSTYLES & FontStyle.Italic.ToString)
				.Checked = CBool(sty And FontStyle.Italic)
				.Enabled = mActiveFontFamily.IsStyleAvailable(System.Drawing.FontStyle.Italic)
			End With
		End If

		If IDExists(FONTSTYLES & FontStyle.Underline.ToString) Then
			With Item(FONTSTYLES & FontStyle.Underline.ToString)
				.Checked = CBool(sty And FontStyle.Underline)
				.Enabled = mActiveFontFamily.IsStyleAvailable(System.Drawing.FontStyle.Underline)
			End With
		End If

		mActiveStyle = sty
		SuspendNotifications = False
	End Sub
#End Region

End Class
End Namespace
