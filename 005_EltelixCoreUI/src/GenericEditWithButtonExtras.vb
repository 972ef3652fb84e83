''' <summary>
''' The OpenFile controls contains a Label, a TextBox, a PushButton and a
''' ToolTip.  Whenever the button is clicked by the end user a file or
''' folder dialog is displayed.
''' </summary>
Public Class OpenFile
    Inherits Eltelix.CoreUI.GenericEditWithButton

    # Region "Event Declarations"

    ''' <summary>
    ''' Raised on every ValueChanged with the inner text box as sender, including typing, not just
    ''' after a dialog selection.
    ''' </summary>
    Public Event FileNameTextChanged(ByVal Sender As System.Windows.Forms.TextBox, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised only after a dialog returns a path that differs, ignoring case, from the current file
    ''' name.
    ''' </summary>
    Public Event FileNameChanged(ByVal Sender As OpenFile, ByVal e As FileNameChangedEventArg)

    # End Region ' Event Declarations

    # Region "Implemenation Declarations"


#Region "Private fields"

    Private Const DIALOG_CUSTOM As String = "Custom" ' custom category & description
    ''' <summary>
    ''' Filter pairs take the form "description|pattern"; FilterIndex 1 in the click handler selects
    ''' the first pair.
    ''' </summary>
    Private m_sFilter As String = "Crystal Report files (*.rpt)|*.rpt|All files (*.*)|*.*"
    Private m_iStyle As OpenFileStyle = OpenFileStyle.ShowFile
    Private m_sDescription As String = ""
    Private m_bFixFileName As Boolean
    Private m_sInitialDirectory As String
    ''' <summary>
    ''' Used only when the text box is empty at the time the folder dialog opens.
    ''' </summary>
    Private m_eRootFolder As System.Environment.SpecialFolder

#End Region

    # End Region ' Implementation Declarations

#Region "Construction and Destruction"
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Me.ButtonText = ""
        Me.ButtonImageKey = "OPEN FOLDER"
        Me.ButtonTip = "Click here to show the file lookup dialog"

        Me.ValueFieldIsLocked = True
        ' Default root for the folder dialog until RootFolder is set.
        m_eRootFolder = Environment.SpecialFolder.MyComputer
    End Sub
#End Region ' Construction and Destruction

    # Region "Properties"

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Custom")> _
    Public Property FixFileName() As Boolean
        Get
            Return m_bFixFileName
        End Get
        Set(ByVal Value As Boolean)
            m_bFixFileName = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Custom")> _
    Public Property FileLabel() As String
        Get
            Return Me.LabelText
        End Get
        Set(ByVal Value As String)
            Me.LabelText = Value
        End Set
    End Property

    Public Property FileLabelWidth() As Integer
        Get
            Return Me.LabelWidth
        End Get
        Set(ByVal Value As Integer)
            Me.LabelWidth = Value
        End Set
    End Property


    <System.ComponentModel.DefaultValue(OpenFileStyle.ShowFile), System.ComponentModel.Browsable(True), System.ComponentModel.Category("Custom")> _
    Public Property Style() As OpenFileStyle
        Get
            Style = m_iStyle
        End Get
        Set(ByVal Value As OpenFileStyle)
            m_iStyle = Value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Filter = CStr(m_sFilter)
        End Get
        Set(ByVal Value As String)
            m_sFilter = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' Null is stored as an empty string, so the folder dialog's Description is never set to
    ''' Nothing from here.
    ''' </summary>
    Public Property Description() As String
        Get
            Description = m_sDescription
        End Get
        Set(ByVal Value As String)
            If Value IsNot Nothing Then
                m_sDescription = Value
            Else
                m_sDescription = ""
            End If
        End Set
    End Property

    ''' <summary>
    ''' Null becomes an empty string, and the click handler treats empty like unset, falling back to
    ''' the user's Documents folder.
    ''' </summary>
    Public Property InitialDirectory() As String
        Get
            Return Me.m_sInitialDirectory
        End Get
        Set(ByVal Value As String)
            If Value IsNot Nothing Then
                m_sInitialDirectory = Value
            Else
                m_sInitialDirectory = ""
            End If
        End Set
    End Property

    Public Property RootFolder() As System.Environment.SpecialFolder
        Get
            Return Me.m_eRootFolder
        End Get
        Set(ByVal Value As System.Environment.SpecialFolder)
            m_eRootFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the inherited Value, so the file name and the text shown are the same data.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return Me.Value
        End Get
        Set(ByVal Value As String)
            Me.Value = Value
        End Set
    End Property

    # End Region ' Properties

    Private Sub OpenFile_ValueChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.ValueChanged
        RaiseEvent FileNameTextChanged(Me.txtFile, e)

    End Sub

    ''' <summary>
    ''' Style decides which dialog opens: a file picker for ShowFile, otherwise a folder browser.
    ''' </summary>
    Private Sub OpenFile_ButtonClicked(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.ButtonClicked
        If m_iStyle = OpenFileStyle.ShowFile Then
            Using dialog As New OpenFileDialog ' common dialog box

            With dialog
                If m_sInitialDirectory IsNot Nothing AndAlso m_sInitialDirectory <> String.Empty Then
                    .InitialDirectory = m_sInitialDirectory
                Else
                    .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                End If
                .Filter = m_sFilter
                .FilterIndex = 1
                ' Restores the process current directory after the dialog closes, so browsing does
                ' not change where relative paths resolve.
                .RestoreDirectory = True

                ' The comparison ignores case, so choosing the same path with different letter
                ' case neither updates FileName nor raises FileNameChanged.
                If .ShowDialog = DialogResult.OK AndAlso String.Compare(Me.FileName, dialog.FileName, True) <> 0 Then
                    Me.FileName = dialog.FileName
                    RaiseEvent FileNameChanged(Me, New FileNameChangedEventArg(Me.FileName))
                End If
            End With
            End Using
        Else
            Using dialog As New FolderBrowserDialog ' common dialog box

            With dialog
                ' A non-empty text box instead seeds SelectedPath, so the dialog opens at the
                ' typed folder rather than at RootFolder.
                If Len(Me.txtFile.Text) = 0 Then
                    .RootFolder = m_eRootFolder
                End If
                .ShowNewFolderButton = True
                .Description = m_sDescription
                .SelectedPath = Me.txtFile.Text
                ' show the dialog
                If .ShowDialog() = DialogResult.OK AndAlso String.Compare(Me.FileName, dialog.SelectedPath, True) <> 0 Then
                    Me.FileName = dialog.SelectedPath
                    RaiseEvent FileNameChanged(Me, New FileNameChangedEventArg(Me.FileName))
                End If
            End With
            End Using
        End If
    End Sub

    ''' <summary>
    ''' When FixFileName is on, a relative or shorthand entry is expanded to a full path when focus
    ''' leaves the value field. For example, "a.txt" resolves against the process current directory.
    ''' </summary>
    Private Sub OpenFile_ValueLeave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.ValueLeave

        If Me.m_bFixFileName AndAlso Len(Me.txtFile.Text) > 0 Then
            Try
                Dim fi As New System.IO.FileInfo(Me.txtFile.Text)
                With fi
                    Me.txtFile.Text = fi.FullName
                End With
            Catch ex As Exception
                Exit Sub
            End Try

        End If
    End Sub
End Class

''' <summary>
''' Carries the newly chosen path for FileNameChanged.
''' </summary>
Public Class FileNameChangedEventArg
    Inherits EventArgs
    Dim _strFileName As Object

    ''' <summary>
    ''' Friend restricts creation to this assembly, so outside code only receives these arguments.
    ''' </summary>
    Friend Sub New(ByVal strFileName As String)

        _strFileName = strFileName

    End Sub

    Public ReadOnly Property FileName() As String
        Get
            Return _strFileName
        End Get
    End Property
End Class
