' Asks the user for a name, and optionally a description, in a modal dialog built on BBDialog.
' Callers either use the shared BBInputBox or set the properties, call ShowDialog, then read
' Canceled and EntityName. The properties only store values in fields: Load copies them into the
' controls, so they must be set before the form is shown. An OK click checks the name, raises
' ValidateName so the caller can add its own checks, and copies the text back into the fields only
' when every check passes. OnLayout hides the description row and shrinks the form once when
' ShowDescription is False.
Namespace Dialogs

    ''' <summary>
    ''' A dialog that allows a user to name something.
    ''' </summary>
    Public NotInheritable Class BBNameDialog
        Inherits BBDialog

        ''' <summary>
        ''' Cancel is passed ByRef from the click arguments, so a handler that sets it to True keeps
        ''' the dialog open, and Message is then shown to the user.
        ''' </summary>
        Event ValidateName(ByVal Name As String, ByVal Description As String, ByRef Message As String, ByRef Cancel As Boolean)

    Private m_sFormTitle As String
    Private m_sFormDesc As String
    Private m_sPromptCaption As String
    Private m_sLegendText As String
    Private m_sEntityName As String
    Private m_sEntityDesc As String
    Private m_bShowDescription As Boolean
    ''' <summary>
    ''' Both limits default to 50 characters and are applied to the text boxes' MaxLength in Load.
    ''' </summary>
    Private m_iMaxNameLength As Integer = 50
    Private m_iMaxDescLength As Integer = 50
    ''' <summary>
    ''' Set to True by the Cancel click and by Closing when the result is Cancel, and set back to
    ''' False only after a successful OK.
    ''' </summary>
    Private m_bCanceled As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        AddHandler txtName.MouseDown, AddressOf handleMouseDown
        ' Both text boxes share one handler, so a right click focuses the clicked box before its
        ' context menu opens.
        AddHandler txtDescription.MouseDown, AddressOf handleMouseDown

    End Sub

#Region "Shared procedures"

    ''' <summary>
    ''' Returns the entered name, or "" when the user cancels; if an exception occurs, its message
    ''' is shown in a message box.
    ''' </summary>
    Shared Function BBInputBox(ByVal sFormTitle As String, _
                               ByVal sPrompt As String, _
                               Optional ByVal sTitle As String = "Name", _
                               Optional ByVal sDescription As String = "Select a name in this step.", _
                               Optional ByVal sLegend As String = "", _
                               Optional ByVal iMaxLength As Integer = 50, _
                               Optional ByVal sDefaultResponse As String = "") As String

        Dim oNameDialog As BBNameDialog

        Try
            oNameDialog = New BBNameDialog
            With oNameDialog
                .Text = sFormTitle
                .FormTitle = sTitle
                .FormDescription = sDescription
                .PromptCaption = sPrompt
                .LegendText = sLegend
                .MaxNameLength = iMaxLength

                ' The default response is placed in txtName by Load and selected on focus, so
                ' typing replaces it.
                .EntityName = sDefaultResponse

                .ShowDialog()

                If Not .Canceled Then
                    BBInputBox = .EntityName
                Else
                    BBInputBox = ""
                End If

            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' The dialog is disposed whether or not ShowDialog succeeded; EntityName has already
            ' been read inside the With block.
            If Not oNameDialog Is Nothing Then
                oNameDialog.Dispose()
                oNameDialog = Nothing
            End If
        End Try

    End Function

#End Region

#Region "Properties"

    Public Property FormTitle() As String
        Get
            Return m_sFormTitle
        End Get
        Set(ByVal Value As String)
            m_sFormTitle = Value
        End Set
    End Property


    Public Property FormDescription() As String
        Get
            Return m_sFormDesc
        End Get
        Set(ByVal Value As String)
            m_sFormDesc = Value
        End Set
    End Property


    Public Property ShowDescription() As Boolean
        Get
            Return m_bShowDescription
        End Get
        Set(ByVal Value As Boolean)
            m_bShowDescription = Value
        End Set
    End Property

    Public Property PromptCaption() As String
        Get
            Return m_sPromptCaption
        End Get
        Set(ByVal Value As String)
            m_sPromptCaption = Value
        End Set
    End Property

    Public Property LegendText() As String
        Get
            Return m_sLegendText
        End Get
        Set(ByVal Value As String)
            m_sLegendText = Value
        End Set
    End Property

    Public Property EntityName() As String
        Get
            Return m_sEntityName
        End Get
        Set(ByVal Value As String)
            m_sEntityName = Value
        End Set
    End Property

    Public Property EntityDescription() As String
        Get
            Return m_sEntityDesc
        End Get
        Set(ByVal Value As String)
            m_sEntityDesc = Value
        End Set
    End Property

    Public Property MaxNameLength() As Integer
        Get
            Return m_iMaxNameLength
        End Get
        Set(ByVal Value As Integer)
            m_iMaxNameLength = Value
        End Set
    End Property

    Public Property MaxDescLength() As Integer
        Get
            Return m_iMaxDescLength
        End Get
        Set(ByVal Value As Integer)
            m_iMaxDescLength = Value
        End Set
    End Property

    Public ReadOnly Property Canceled() As Boolean
        Get
            Return m_bCanceled
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Display some stuff to the user on form load.
    ''' </summary>
    Private Sub BBNameDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Display the title of the dialog:
        Title = m_sFormTitle
        Description = m_sFormDesc

        ' Len of Nothing is 0, so an unset prompt falls back to "&Name:", where the ampersand
        ' marks N as the access key.
        If Len(m_sPromptCaption) > 0 Then
            lblName.Text = m_sPromptCaption
        Else
            lblName.Text = "&Name:"
        End If

        lblLegend.Text = m_sLegendText

        txtName.Text = m_sEntityName
        ' MaxLength limits what the user types but does not shorten a longer default already
        ' assigned to Text.
        txtName.MaxLength = m_iMaxNameLength

        txtDescription.Text = m_sEntityDesc
        txtDescription.MaxLength = m_iMaxDescLength

        SetupContextMenu()
    End Sub

    ''' <summary>
    ''' Validate user input on clicking OK.
    ''' </summary>
    Private Sub BBNameDialog_OKClick(ByVal sender As Object, ByRef e As Eltelix.CoreUI.Dialogs.BBDialog.BBDialogClickEventArgs) _
        Handles MyBase.OKClick
        Dim oException As Exception
        Dim sMessage As String

        'Check for required fields:
        If Len(txtName.Text) = 0 Then
            MsgBox("Required field missing:  Name", MsgBoxStyle.OKOnly Or MsgBoxStyle.Information, Me.Text)
            ' Focus is wrapped in an empty Try so that a focus failure cannot stop the cancel
            ' below.
            Try
                txtName.Focus()
            Catch oException
            End Try
            e.Cancel = True
            Exit Sub
        End If

        ' If no handler is attached, e.Cancel keeps its current value and sMessage stays Nothing.
        RaiseEvent ValidateName(txtName.Text, txtDescription.Text, sMessage, e.Cancel)
        If e.Cancel Then
            MsgBox(sMessage, MsgBoxStyle.Information Or MsgBoxStyle.OKOnly, Me.Text)
            Try
                txtName.Focus()
            Catch oException
            End Try
            Exit Sub
        End If

        ' The fields change only after both checks pass, so a rejected or canceled dialog leaves
        ' EntityName at its initial value.
        m_sEntityName = txtName.Text
        m_sEntityDesc = txtDescription.Text

        m_bCanceled = False
        ' Setting DialogResult on a modal form closes it.
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Select text in a text box on GotFocus
    ''' </summary>
    Private Sub txtName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.GotFocus
        ' Selecting all text on focus lets the user overwrite the current value by typing.
        txtName.SelectAll()
    End Sub
    Private Sub txtDescription_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.GotFocus
        txtDescription.SelectAll()
    End Sub

    Private Sub BBNameDialog_CancelClick(ByVal sender As Object, ByRef e As Eltelix.CoreUI.Dialogs.BBDialog.BBDialogClickEventArgs) _
    Handles MyBase.CancelClick
        m_bCanceled = True
        Me.DialogResult = DialogResult.Cancel
    End Sub
    Private Sub BBNameDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing a modal form with the title-bar close box also gives a Cancel result, so that
        ' path is marked as canceled too.
        If Me.DialogResult = DialogResult.Cancel Then m_bCanceled = True
    End Sub
    Private Sub handleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The sender is cast to Control; only the two text boxes are wired to this handler.
        Dim ctrl As System.Windows.Forms.Control = sender
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If ctrl.CanFocus() = True Then
                ctrl.Focus()
            End If
        End If
        ctrl = Nothing
    End Sub

    Private Sub SetupContextMenu()
        ' Each box gets its own menu instance, built from an EditComMenu bound to this form and
        ' the "EDITCOMMENU" key.
        txtName.ContextMenu = New CoreUI.BBComHandlers.BBComContextMenu(New CoreUI.BBComHandlers.EditComMenu(Me), "EDITCOMMENU")
        txtDescription.ContextMenu = New CoreUI.BBComHandlers.BBComContextMenu(New CoreUI.BBComHandlers.EditComMenu(Me), "EDITCOMMENU")
    End Sub


    ''' <summary>
    ''' OnLayout runs many times, and this flag makes sure the height reduction below is applied
    ''' only once.
    ''' </summary>
    Dim bInit As Boolean

    Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)

        If Not m_bShowDescription Then
            lblDesc.Visible = False
            txtDescription.Visible = False
            ' The legend moves up into the slot left by the hidden description box.
            lblLegend.Top = txtDescription.Top

            If bInit = False Then
                ' Example: a 200-pixel form with a 20-pixel description box becomes 180 on the
                ' first layout; without bInit, every later layout would shrink it by another 20.
                Me.Height = Me.Height - txtDescription.Height
            End If

            bInit = True
        End If

        MyBase.OnLayout(levent)
    End Sub

End Class


End Namespace
