' A user control for choosing an export format from a combo box, a folder through OpenFile1 and a
' file name in a text box, which also holds the option values to apply to the chosen format.
' LoadExportFormats fills the combo box with one ExportWriter per format that earlier
' ExcludeFormatFromList calls did not exclude. Each selection stores the writer in
' m_oCurrentExportformat, pushes the control's option properties into its implementor through
' LoadOptions, and swaps the file name's extension. After the options dialog returns OK,
' SetOptions copies the implementor's values back, so the properties and the selected implementor
' stay in step both ways. Text changes in the file and path boxes are raised again as this
' control's own events.
Imports System.Windows.Forms

Imports Eltelix.Core.Export
Imports Eltelix.CoreUI.BBComHandlers
Imports System.IO.Path

Namespace Export
Public Class ctlExport
    Inherits System.Windows.Forms.UserControl
    Const DIALOG_CUSTOM As String = "Custom"

    ''' <summary>
    ''' Indexed by ExportFormats value, True meaning the format is left out of the list; it stays
    ''' Nothing until the first exclusion, and Nothing means nothing is excluded.
    ''' </summary>
    Private m_bExcludeFormat() As Boolean

    ''' <summary>
    ''' Set only in the SelectedValueChanged handler; LoadOptions, SetOptions, the options button
    ''' and the file name Leave handler all read it and assume a format has been selected.
    ''' </summary>
    Private m_oCurrentExportformat As ExportWriter

    Private m_sMsgBoxCaption As String
    Private m_sDescription As String

#Region "Public Events and Nested Classes"
    Public Delegate Sub FileNameTextChangedEventHandler(ByVal sender As System.Windows.Forms.TextBox, ByVal e As System.EventArgs)

    Public Event FileNameTextChanged As FileNameTextChangedEventHandler

    Public Delegate Sub PathNameTextChangedEventHandler(ByVal sender As System.Windows.Forms.TextBox, ByVal e As System.EventArgs)
    Public Event PathNameTextChanged As PathNameTextChangedEventHandler

#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Entering the file name box selects all its text, and a right click gives it focus first,
        ' so its context menu acts on this box.
        AddHandler Me.txt_FileName.Enter, AddressOf Me.TextBoxHandler
        AddHandler Me.txt_FileName.MouseDown, AddressOf Me.TextBoxMouseDown

    End Sub
#End Region


    Private Sub TextBoxHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(sender, TextBox).SelectAll()
    End Sub

    Private Sub TextBoxMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim TextBoxObj As System.Windows.Forms.TextBox
        TextBoxObj = CType(sender, System.Windows.Forms.TextBox)

        If CType(e.Button, System.Int32) = CType(System.Windows.Forms.MouseButtons.Right, System.Int32) Then
            If TextBoxObj.CanFocus = True Then
                TextBoxObj.Focus()
            End If
        End If

        TextBoxObj = Nothing
    End Sub


    Public Sub ExcludeFormatFromList(ByVal iExportFormat As ExportFormats)
        ' ReDim x(n) makes n + 1 slots, so an enum with three members valued 0, 1 and 2 gets
        ' indexes 0 to 3. Exclusions only take effect if made before LoadExportFormats first fills
        ' the list.
        If m_bExcludeFormat Is Nothing Then ReDim m_bExcludeFormat(System.Enum.GetValues(GetType(ExportFormats)).GetLength(0))
        m_bExcludeFormat(iExportFormat) = True
    End Sub

	Public Sub LoadExportFormats(Optional ByVal iDefaultExportformat As ExportFormats = ExportFormats.CharacterDelimited, Optional ByVal bAddUTF8Encoding As Boolean = False, Optional ByVal bAddASCIIEncoding As Boolean = False)
		'Load the export formats into the combobox:
		Dim iExportFormat As ExportFormats
		Dim iIndex As Integer
		Dim oDefaultWriter As ExportWriter = Nothing
		Dim cmbExportFormat As System.Windows.Forms.ComboBox
		cmbExportFormat = Me.cmb_ExportFormat

		' Filling happens only while the list is empty, so later calls add no duplicates and also
		' ignore new defaults, encodings or exclusions.
		If cmbExportFormat.Items.Count = 0 Then
			cmbExportFormat.BeginUpdate()
			' Sorting puts the entries in display order, not enum order, so the selected entry is
			' found by its position once all entries are added.
			cmbExportFormat.Sorted = True

			With cmbExportFormat.Items
				For Each iExportFormat In System.Enum.GetValues(GetType(ExportFormats))

					'!!! Only add if this format is not excluded:
					If m_bExcludeFormat Is Nothing OrElse m_bExcludeFormat(iExportFormat) = False Then

						'!!! Add plain text file with UTF-8 encoding:
						If iExportFormat = iDefaultExportformat Then
							' Only the default entry gets a chosen encoding, and ASCII wins when
							' both flags are set.
							If bAddASCIIEncoding Then
								oDefaultWriter = New ExportWriter(iExportFormat, System.Text.Encoding.ASCII)
							ElseIf bAddUTF8Encoding Then
								oDefaultWriter = New ExportWriter(iExportFormat, System.Text.Encoding.UTF8)
							Else
								oDefaultWriter = New ExportWriter(iExportFormat)
							End If
							.Add(oDefaultWriter)
						Else
							.Add(New ExportWriter(iExportFormat))
						End If

					End If

				Next
			End With

			' iIndex stays 0 when the default format was excluded, so the first sorted entry is
			' selected instead. Setting SelectedIndex raises SelectedValueChanged, which runs
			' LoadOptions and updates the file name's extension.
			If oDefaultWriter IsNot Nothing Then iIndex = cmbExportFormat.Items.IndexOf(oDefaultWriter)
			cmbExportFormat.SelectedIndex = iIndex
			cmbExportFormat.EndUpdate()
		End If

		cmbExportFormat = Nothing

		' Copied on every call, even when the list was already filled.
		Me.OpenFile1.Description = m_sDescription

	End Sub

    ''' <summary>
    ''' PathName is the text held by OpenFile1 and FileName is the text box. FileNameandPath joins
    ''' the two.
    ''' </summary>
    Public Property PathName() As String
        Get
            Return Me.OpenFile1.FileName
        End Get
        Set(ByVal Value As String)
            Me.OpenFile1.FileName = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return Me.txt_FileName.Text
        End Get
        Set(ByVal Value As String)
            Me.txt_FileName.Text = Value
        End Set
    End Property

    Public ReadOnly Property ExportFormat As ExportFormats
        Get
            Dim cmbExportFormat As ComboBox

            cmbExportFormat = Me.cmb_ExportFormat

            ' With an empty list the getter falls through and returns the enum's zero value.
            If cmbExportFormat.Items.Count > 0 Then
                Return CType(cmbExportFormat.SelectedItem, ExportWriter).ExportFormat

            End If
            cmbExportFormat = Nothing
        End Get
    End Property

    Public ReadOnly Property SelectedExportFormat As ExportWriter
        Get
            Dim cmbExportFormat As System.Windows.Forms.ComboBox
            cmbExportFormat = Me.cmb_ExportFormat

            If cmbExportFormat.Items.Count > 0 Then
                Return CType(cmbExportFormat.SelectedItem, ExportWriter)
            End If
            cmbExportFormat = Nothing
        End Get
    End Property


    Public ReadOnly Property FileNameandPath() As String
        Get
            ' Path.Combine joins the folder and the name, so "C:\Out" and "data.csv" give
            ' "C:\Out\data.csv". A rooted file name replaces the folder entirely.
            Return Combine(Me.PathName, Me.FileName)
        End Get
    End Property
    '----------------------------------------------------------------
    'Following is related to Export Options: Export Characteristics
    '----------------------------------------------------------------
	Private m_CreateHeader As Boolean
	''' <summary>
	''' These option fields only hold values. They reach the selected implementor through
	''' LoadOptions when the format changes, and are refreshed through SetOptions after the dialog
	''' returns OK.
	''' </summary>
	Public Property CreateHeader() As Boolean
        Get
            return m_CreateHeader
        End Get
        Set(ByVal Value As Boolean)
			m_CreateHeader = Value
        End Set
    End Property

	Private m_UseQuotes As Boolean
	Public Property UseQuotes() As Boolean
        Get
			Return m_UseQuotes
        End Get
		Set(ByVal Value As Boolean)
			m_UseQuotes = Value
        End Set
    End Property

	Private m_Separator As String
	Public Property Separator() As String
        Get
			Return m_Separator
        End Get
        Set(ByVal Value As String)
			' A tab is stored as "{Tab}", and a space or an empty string as "{Space}", so setting
			' vbTab and reading back gives "{Tab}". These stored forms are what LoadOptions hands
			' to the implementor.
			Select Case Value
                Case vbTab
					m_Separator = "{Tab}"
                Case " ", ""
					m_Separator = "{Space}"
                Case Else
					m_Separator = Value
            End Select
        End Set
    End Property

   
	Private m_OpenInExcel As Boolean
	Public Property OpenInExcel() As Boolean
        Get
			Return m_OpenInExcel
        End Get
		Set(ByVal Value As Boolean)
			m_OpenInExcel = Value
        End Set
    End Property
    '----------------------------------------------------------------
	'Following is related to XML Export Options: Export Characteristics
    '----------------------------------------------------------------
	Private m_IncludeSchema As Boolean
	Public Property IncludeSchema() As Boolean
        Get
			Return m_IncludeSchema
        End Get
		Set(ByVal Value As Boolean)
			m_IncludeSchema = Value
        End Set
    End Property

    Public Sub ValidateFileName()
        Try
            ' The path is checked before the file name, so the file check runs only once the path
            ' passes. Each failure is thrown again with the offending control's text in the
            ' message and the original exception as InnerException.
            Eltelix.Core.UtilityCode.FilesAndFolders.ValidatePath(Me.PathName, True, Me.OpenFile1, "Specify a valid path")
        Catch dpe As Exception
            Throw New Exception("Invalid path: " & Me.OpenFile1.Text, dpe)
        End Try
        Try
            Eltelix.Core.UtilityCode.FilesAndFolders.ValidateFileName(Me.FileName, Me.PathName, False, True, Me.OpenFile1, Me.txt_FileName)

        Catch fne As Exception
            Throw New Exception("Invalid file: " & Me.txt_FileName.Text, fne)
        End Try
    End Sub

    Public Property MessageBoxCaption() As String
        Get
            Return Me.m_sMsgBoxCaption

        End Get
        Set(ByVal Value As String)

            Me.m_sMsgBoxCaption = Value

        End Set
    End Property


    Public Property Description() As String
        Get
            Return Me.m_sDescription

        End Get
        Set(ByVal Value As String)

            Me.m_sDescription = Value


        End Set
    End Property


    Private Sub cmb_ExportFormat_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_ExportFormat.SelectedValueChanged
        Dim cmb As System.Windows.Forms.ComboBox = CType(sender, System.Windows.Forms.ComboBox)

        m_oCurrentExportformat = CType(cmb.SelectedItem, ExportWriter)

        ' Runs before the extension update, so options set on the control carry over to each newly
        ' selected format.
        LoadOptions()
        '!!! Update the suffix of the file name:
        Dim ext As String = m_oCurrentExportformat.FormatImplementor.DefaultExtension
        ' Only the text before the first dot is kept, and the default extension is appended to it
        ' directly, so "report.v2.csv" becomes "report" plus the new extension. An empty box, or
        ' one starting with a dot, gives an empty first part and is left unchanged.
        Dim strArray() As String = Split(txt_FileName.Text, ".", , CompareMethod.Binary)
        ' XML never enables the options button, whatever SupportsOptions reports.
        If m_oCurrentExportformat.ExportFormat = ExportFormats.XML Then
            tbiShowDialog.Enabled = False
        Else
            tbiShowDialog.Enabled = m_oCurrentExportformat.FormatImplementor.SupportsOptions
        End If
        If Len(strArray(0)) > 0 Then
            txt_FileName.Text = strArray(0) & ext
        End If

    End Sub


    Private Sub txt_FileName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_FileName.TextChanged
        ' The text box is raised again as this control's FileNameTextChanged, and OpenFile1's
        ' change as PathNameTextChanged below, so callers need not reach into the child controls.
        RaiseEvent FileNameTextChanged(CType(sender, System.Windows.Forms.TextBox), e)
    End Sub

    Private Sub OpenFile1_FileNameTextChanged(ByVal Sender As System.Windows.Forms.TextBox, ByVal e As System.EventArgs) Handles OpenFile1.FileNameTextChanged
        RaiseEvent PathNameTextChanged(Sender, e)
    End Sub

    Private Sub SetupContextMenu()
        ' The context menu is attached on Load rather than in the constructor.
        Me.txt_FileName.ContextMenu = New Eltelix.CoreUI.BBComHandlers.BBComContextMenu(New EditComMenu(Me), "EDITCOMMENU")
    End Sub


    Private Sub ctlExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetupContextMenu()
    End Sub

    Private Sub ctlExport_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
        Me.SuspendLayout()

        With Me.lblExportFormat
            .TextAlign = System.Drawing.ContentAlignment.TopRight
            .Bounds = New Rectangle(0, 3, 70, Me.lblExportFormat.Height)
            Me.cmb_ExportFormat.Location = New Point(.Bounds.Right + 2, 0)
            ' Labels are 70 wide, and the options button is 24 wide with 2-pixel gaps. With the
            ' combo box at X = 72, the threshold is 72 + 118 + 26 = 216, so a 200-pixel-wide
            ' control shrinks the combo box to 200 - 98 = 102. If the result would be negative,
            ' the width is left as it was.
            If Me.Width < Me.cmb_ExportFormat.Location.X + 118 + 24 + 2 Then
                'If there's not enough space for the export type, then shrink it as needed
                If (Me.Width - (Me.cmb_ExportFormat.Location.X + 24 + 2)) >= 0 Then
                    Me.cmb_ExportFormat.Width = (Me.Width - (Me.cmb_ExportFormat.Location.X + 24 + 2))
                End If
            End If
            Me.tbiShowDialog.Location = New Point(Me.cmb_ExportFormat.Bounds.Right + 2, 0)
            Me.tbiShowDialog.FixedSize = New Drawing.Size(24, Me.cmb_ExportFormat.Height)
        End With

        With Me.OpenFile1

            .FileLabelWidth = 70
            .Location = New Point(0, Me.cmb_ExportFormat.Bounds.Bottom + 6)
            .Width = Me.Width

        End With
        With Me.lblFileName
            .TextAlign = System.Drawing.ContentAlignment.TopRight
            ' The label sits 3 pixels lower than the text box placed at +6, and it borrows
            ' lblExportFormat's height so both labels match.
            .Bounds = New Rectangle(0, Me.OpenFile1.Bounds.Bottom + 6 + 3, 70, Me.lblExportFormat.Height)
            Me.txt_FileName.Location = New Point(Me.lblFileName.Bounds.Right + 2, Me.OpenFile1.Bounds.Bottom + 6)
            If Me.Width - Me.txt_FileName.Location.X >= 0 Then
                Me.txt_FileName.Width = (Me.Width - Me.txt_FileName.Location.X)
            End If
        End With

        Me.ResumeLayout()
    End Sub

    Private Sub tbiShowDialog_ButtonClick(ByVal sender As Object, ByVal args As System.EventArgs) Handles tbiShowDialog.ButtonClick
        ' The dialog receives the current writer and edits its implementor. On OK, SetOptions
        ' copies those values back into this control's properties.
        Dim oExportOptionsForm As New frm_ExportOption(Me.m_oCurrentExportformat)
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor


            If oExportOptionsForm.ShowDialog = DialogResult.OK Then
                'These set calls are just to make sure names are properly Get/Set on the properties
                Call SetOptions()
            End If

        Catch err As Exception
            ' Any failure, including one while the dialog opens, is shown in a message box with
            ' MessageBoxCaption. Finally then closes and disposes the form and restores the
            ' cursor.
            MsgBox(err.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MessageBoxCaption)
        Finally
            oExportOptionsForm.Close()
            oExportOptionsForm.Dispose()
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub
    'Reaches into the Form and pulls the proper values into the modules and the controls
    Private Sub LoadOptions()

        ' Only these three formats get options pushed in, and each cast assumes FormatImplementor
        ' is the class that matches its format. Any other format is left untouched.
        Select Case Me.m_oCurrentExportformat.ExportFormat
            Case ExportFormats.CharacterDelimited
                With CType(Me.m_oCurrentExportformat.FormatImplementor, ExportImplementor_CharacterDelimited)
                    .CreateHeader = Me.CreateHeader
                    .UseQuotes = Me.UseQuotes
                    .Separator = Me.Separator
                    .OpenInExcel = Me.OpenInExcel
                End With
            Case ExportFormats.XML
                CType(Me.m_oCurrentExportformat.FormatImplementor, ExportImplementor_XML).IncludeSchema = Me.IncludeSchema
            Case ExportFormats.Excel
                With CType(Me.m_oCurrentExportformat.FormatImplementor, ExportImplementor_Excel)
                    .CreateHeader = Me.CreateHeader
                    .OpenInExcel = Me.OpenInExcel
                End With
        End Select

    End Sub

    'Reaches into the Form and puts the values into the modules and user control Properties
    Private Sub SetOptions()
        ' Values come back through the property setters, so a returned tab separator is stored
        ' again as "{Tab}".
        Select Case Me.m_oCurrentExportformat.ExportFormat

            Case ExportFormats.CharacterDelimited
                With CType(Me.m_oCurrentExportformat.FormatImplementor, ExportImplementor_CharacterDelimited)
                    Me.CreateHeader = .CreateHeader
                    Me.UseQuotes = .UseQuotes
                    Me.Separator = .Separator
                    Me.OpenInExcel = .OpenInExcel
                End With
            Case ExportFormats.XML
                Me.IncludeSchema = CType(Me.m_oCurrentExportformat.FormatImplementor, ExportImplementor_XML).IncludeSchema
            Case ExportFormats.Excel
                With CType(Me.m_oCurrentExportformat.FormatImplementor, ExportImplementor_Excel)
                    Me.CreateHeader = .CreateHeader
                    Me.OpenInExcel = .OpenInExcel
                End With
        End Select
    End Sub


    Private Sub txt_FileName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_FileName.Leave
        'First: validate: 
        If Len(Me.txt_FileName.Text) > 0 Then
            ' The comparison ignores case, so "Data.CSV" is kept as it is when the extension is
            ' ".csv", while "data" gets the default extension appended. An empty box is left
            ' alone.
            If Not Me.txt_FileName.Text.ToLower.EndsWith(Me.m_oCurrentExportformat.FormatImplementor.DefaultExtension.ToLower) Then
                Me.txt_FileName.Text = Me.txt_FileName.Text & _
                    Me.m_oCurrentExportformat.FormatImplementor.DefaultExtension
            End If
        End If
    End Sub
End Class
End Namespace
