' Exposes the transaction form's state through properties and handles its lifecycle and keyboard
' events. Loading hides the enhanced menu items, centers and builds the form, then clears the
' plugin's busy state. Closing closes the active control and then frees the four transaction
' grids. Properties read and write backing fields shared with the rest of the partial class, and
' ConstituentID goes through the Constituent provider, so Constituent must be set before it is
' used.
Imports System.ComponentModel
Imports System.Net.NetworkInformation

Partial Public Class frm_Transaction_Main
    Inherits System.Windows.Forms.Form

#Region " Class Instance Variables "

#End Region

#Region " Properties "
    Public Property TransactionType() As BuiltinTransactionType
        Get
            Return moTransactionType
        End Get
        Set(ByVal value As BuiltinTransactionType)
            moTransactionType = value
        End Set
    End Property

    Public Property Constituent() As ConstituentDataProvider
        Get
            Return moConstituent
        End Get
        Set(ByVal value As ConstituentDataProvider)
            moConstituent = value
        End Set
    End Property

    Public Property ConstituentID() As Integer
        Get
            ' Val parses only the leading numeric text, so an empty or non-numeric system id
            ' yields 0 before CInt converts it.
            Return CInt(Val(Constituent.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, 0, Nothing, "")))
        End Get
        Set(ByVal value As Integer)
            Constituent.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, CStr(value), "", Nothing)
        End Set
    End Property

    Public ReadOnly Property Transaction() As Transaction
        Get
            Return moCurrentNetComTransaction
        End Get
    End Property

    Public Property GiftHelper() As GiftAndRegInformationHelper
        Get
            ' Each read builds a new helper from the current Plugin and Transaction, so a value
            ' assigned through the setter is replaced on the next read.
            moGiftHelper = New GiftAndRegInformationHelper(Plugin, Transaction)
            Return moGiftHelper
        End Get
        Set(ByVal value As GiftAndRegInformationHelper)
            moGiftHelper = value
        End Set
    End Property

    Private ReadOnly Property IsAutomationEnvironment() As Boolean
        Get
            ' UCase makes the match case-insensitive, so "automation" also counts; when the
            ' setting is missing or different, the getter reaches its end and returns the default
            ' False.
            If System.Configuration.ConfigurationManager.AppSettings("Environment") IsNot Nothing AndAlso UCase(System.Configuration.ConfigurationManager.AppSettings("Environment")) = "AUTOMATION" Then
                Return True
            End If
        End Get
    End Property

#End Region

    Private Sub frm_Transaction_Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'We dont want to actually close this form, we only want to close the active control loaded in it
        CloseActiveControl(False, True) 'close transaction type, but do not refresh the tree view yet.
        ' The grids are freed only after the active control has been closed.
        FreeGrids()
    End Sub

    Private Sub FreeGrids()
        ' Each field is set to Nothing right after its grid is disposed, so later code in the
        ' class cannot reach a disposed wrapper through it.
        FreeGrid(GridTransactions, TabPage_All)
        GridTransactions = Nothing
        FreeGrid(GridLinkedTransactions, TabPage_Linked)
        GridLinkedTransactions = Nothing
        FreeGrid(GridMatchedTransactions, TabPage_Matched)
        GridMatchedTransactions = Nothing
        FreeGrid(GridUnmatchedTransactions, TabPage_Unmatched)
        GridUnmatchedTransactions = Nothing
    End Sub
    Private Sub FreeGrid(ByVal oGrid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper, ByVal tp As TabPage)
        ' Errors from Clear or Remove are swallowed, and the Finally block disposes the grid
        ' either way.
        Try
            oGrid.Clear()
            If tp IsNot Nothing Then
                tp.Controls.Remove(oGrid)
            End If
        Catch ex As Exception
        Finally
            oGrid.Dispose()
        End Try
    End Sub

    Private Sub frm_Transaction_Main_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.Alt AndAlso e.Control AndAlso e.KeyCode = Keys.F6 Then
            If MsgBox("Are you sure you want to check in all unprocessed transactions?", MsgBoxStyle.OkCancel, Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Ok Then
                ' ForceCheckIn returns the number of transactions checked in, which the message
                ' shows before the form is refreshed.
                MsgBox(Transaction.ForceCheckIn(Plugin, moTransactionType.Guid) & " unprocessed transactions have been checked in.")
                RefreshForm()
            End If
        ElseIf e.Alt AndAlso e.Control AndAlso e.KeyCode = Keys.F8 Then
            MsgBox("Enhanced Transaction Tools Enabled", , "Enhanced Options")
            ' These items are hidden on every load, so Ctrl+Alt+F8 shows them only until the form
            ' is loaded again.
            TransactionDataToolStripMenuItem.Visible = True
            TransactionGridToolStripMenuItem.Visible = True
            ToolStripSeparatorEnhanced.Visible = True
        ElseIf e.Alt AndAlso e.Control AndAlso e.KeyCode = Keys.F12 Then
            MsgBox("Initialize Console")
            ' AllocConsole gives the process a console window, so later Console.WriteLine output
            ' has somewhere to go; elsewhere than Windows the standard output is the console.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then AllocConsole()
            Console.WriteLine("Console Initialized")
        ElseIf e.KeyCode = Keys.F5 Then
            RefreshForm()
        End If
    End Sub

    Private Sub frm_Transaction_Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TransactionDataToolStripMenuItem.Visible = False
        TransactionGridToolStripMenuItem.Visible = False
        ToolStripSeparatorEnhanced.Visible = False
        CenterToScreen()
        BuildForm()
        Plugin.Busy(False, "")
        ' The flag is set last, after BuildForm and the busy reset have finished.
        mbFormLoaded = True
    End Sub

    Private Sub DetermineTypeOptions()
        mbSupportsBulkProcessing = moTransactionType.SupportsBulkProcessing
        mbOnConstituentPage = TypeOf moTransactionType Is ConstituentTransactionType
        msCurrentTransactionName = moTransactionType.Name
        ' TrimEnd removes every trailing lowercase s: "Gifts" gives "Gift", but "Address" gives
        ' "Addre".
        msCurrentTransactionNameSingular = msCurrentTransactionName.TrimEnd("s"c)
    End Sub
End Class
