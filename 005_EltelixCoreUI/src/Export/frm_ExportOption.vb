Namespace Export
Partial Public Class frm_ExportOption
    Inherits Dialogs.BBDialog


    ''' <summary>
    ''' The parameterless constructor leaves this Nothing. Load and OK both use it, so the dialog
    ''' must be built with the writer constructor.
    ''' </summary>
    Private m_oExportWriter As Eltelix.Core.Export.ExportWriter

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of the Export Options dialog
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Creates a new instance of the Export options
    ''' </summary>
    ''' <param name="oExportWriter">The export writer for which this instance of the options will set 
    ''' the options</param>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Sub New(ByVal oExportWriter As Eltelix.Core.Export.ExportWriter)
        Me.New()
        m_oExportWriter = oExportWriter
    End Sub

#End Region
''' <summary>
''' Option changes reach the writer's implementor only through this OK handler.
''' </summary>
Private Sub frm_ExportOption_OKClick(ByVal sender As Object, ByRef e As Dialogs.BBDialog.BBDialogClickEventArgs) Handles Me.OKClick
        SaveObject()
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub frm_ExportOption_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Description = Eltelix.Core.UtilityCode.StringLocalizer.BBString("Select from the following options to customize the format of the output file.")

        Me.SetUpForm()

    End Sub


    ''' <summary>
    ''' Gets the delimitedfield value without special characters
    ''' </summary>
    ''' <param name="sInPut">The string to be converted</param>
    ''' <returns>An object with value of the string 
    ''' </returns>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Private Function GetSeparatorValue(ByVal sInPut As String)

        ' Maps a stored separator to its combo entry, e.g. a tab character becomes "{Tab}". Comma
        ' and semicolon appear as themselves.
        Select Case sInPut
            Case vbTab
                Return "{Tab}"
            Case " "
                Return "{Space}"
            Case Else
                Return sInPut
        End Select

    End Function

    ''' <summary>
    ''' Sets the options for the dialog based on the options in the export writer
    ''' </summary>
    ''' <remarks>
    ''' the export implementor classes are passed by reference and deviate based on the option that is selected in class
    ''' </remarks>
    Private Sub SetUpForm()

        ' ExportFormat and FormatImplementor must agree; each cast below fails otherwise. Formats
        ' not listed keep the designer defaults.
        Select Case m_oExportWriter.ExportFormat
            Case Eltelix.Core.Export.ExportFormats.CharacterDelimited

                With CType(m_oExportWriter.FormatImplementor, Eltelix.Core.Export.ExportImplementor_CharacterDelimited)
                    Me.chk_IncludeHeader.Checked = .CreateHeader
                    Me.chk_Quotes.Checked = .UseQuotes
                    Me.cmb_Separator.Text = Me.GetSeparatorValue(.Separator)
                    Me.chk_OpenInApplication.Checked = .OpenInExcel

                End With

            Case Eltelix.Core.Export.ExportFormats.XML

                With Me.chk_IncludeHeader
                    ' For XML the header check box stands for the schema choice, and SaveObject
                    ' reads it back into IncludeSchema.
                    .Text = "Include Schema"
                    .Checked = CType(Me.m_oExportWriter.FormatImplementor, Eltelix.Core.Export.ExportImplementor_XML).IncludeSchema
                End With

                Me.chk_Quotes.Visible = False
                Me.Label1.Visible = False
                Me.cmb_Separator.Visible = False

            Case Eltelix.Core.Export.ExportFormats.Excel

                Me.chk_Quotes.Visible = False
                Me.Label1.Visible = False
                Me.cmb_Separator.Visible = False

                ' Moves the open-in check box up into the hidden quotes row so no gap is left.
                Me.chk_OpenInApplication.Top = Me.chk_Quotes.Top

                With CType(Me.m_oExportWriter.FormatImplementor, Eltelix.Core.Export.ExportImplementor_Excel)
                    Me.chk_IncludeHeader.Checked = .CreateHeader
                    Me.chk_OpenInApplication.Checked = .OpenInExcel
                End With

        End Select
    End Sub

    Private Sub SaveObject()
        Select Case Me.m_oExportWriter.ExportFormat
            Case Eltelix.Core.Export.ExportFormats.CharacterDelimited

                With CType(Me.m_oExportWriter.FormatImplementor, Eltelix.Core.Export.ExportImplementor_CharacterDelimited)
                    .CreateHeader = Me.chk_IncludeHeader.Checked
                    .UseQuotes = Me.chk_Quotes.Checked
                    ' Saves the displayed entry text, which for tab and space is the "{Tab}" or
                    ' "{Space}" token.
                    .Separator = Me.cmb_Separator.Text
                    .OpenInExcel = Me.chk_OpenInApplication.Checked
                End With

            Case Eltelix.Core.Export.ExportFormats.XML

                CType(Me.m_oExportWriter.FormatImplementor, Eltelix.Core.Export.ExportImplementor_XML).IncludeSchema = _
                    Me.chk_IncludeHeader.Checked

            Case Eltelix.Core.Export.ExportFormats.Excel

                With CType(Me.m_oExportWriter.FormatImplementor, Eltelix.Core.Export.ExportImplementor_Excel)
                    .CreateHeader = Me.chk_IncludeHeader.Checked
                    .OpenInExcel = Me.chk_OpenInApplication.Checked
                End With

        End Select
    End Sub
End Class
End Namespace
