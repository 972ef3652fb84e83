Imports System.Reflection
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports LuminateOnlineREPluginUI

''' <summary>
''' The plug-in on a fresh host database seeded with transactions, and a user's hands on its
''' screens: opens a screen the way the program does, runs the user's steps once it is up, and
''' answers the dialogs that open over it.
''' </summary>
Public MustInherit Class PluginUi
    Protected Const CONSTITUENTS As String = "DCEAFCC7-0290-488e-A194-953DE66D6AAB"
    Protected Const GIFTS As String = "9DC7AD6E-BDAD-4704-A719-4610D665B33A"

    Protected _plugin As Plugin
    Protected _form As Form
    ''' <summary>What to do with the next dialog that opens over the form.</summary>
    Protected ReadOnly _answers As New Queue(Of Action(Of Form))

    ''' <summary>A fresh host database with the plug-in's tables, a supervisor and the given numbers of
    ''' constituent updates (online IDs 1001...) and gifts (2001...).</summary>
    Protected Function OpenDatabase(constituentCount As Integer, giftCount As Integer) As HostDatabase.Database
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "mainform-" & Guid.NewGuid().ToString("N") & ".db")
        HostStandIn.Host.Open(path, "INSERT INTO USERS (ID, NAME, SUPERVISOR) VALUES (1, 'Supervisor', 1)")
        Dim sc = New HostStandIn.ShellHost("Supervisor").SessionContext
        _plugin = New Plugin(sc)
        Call New Revisions(_plugin).RunLatestRevisions()
        For i = 1 To constituentCount
            AddTransaction(CONSTITUENTS, Constituent("Ann" & i, "Lee"), CStr(1000 + i))
        Next
        For i = 1 To giftCount
            Dim gift As New GiftTransaction With {.Origin = New OriginInformation With {.TransactionDate = Now}, .Gift = New GiftInformation With {.Amount = 10 * i},
                                                  .Donor = New DonorInformation With {.FirstName = "Bo" & i, .LastName = "Kim", .Address = New AddressInformation With {.StreetAddress = "1 Main St", .City = "Town"}}}
            AddTransaction(GIFTS, gift, CStr(2000 + i))
        Next
        _plugin.Init(sc)
        Return HostDatabase.Database.Current
    End Function

    Protected Shared Function Constituent(first As String, last As String) As ConstituentTransaction
        Return New ConstituentTransaction With {.Origin = New OriginInformation With {.TransactionDate = Now},
            .Data = New ConstitData With {.Biographical = New BioData With {.First_Name = New FieldData With {.Value = first}, .Last_Name = New FieldData With {.Value = last}}}}
    End Function

    ''' <summary>A pending transaction as the online service leaves it: its data encrypted with the database's key.</summary>
    Protected Sub AddTransaction(type As String, data As Object, luminateID As String)
        Dim key = New CyneVik.RELOEncryption().GetEncryptionKey(_plugin.SessionContext)
        Dim xml = Eltelix.WebServices.Adapter.RE.LO.Common.EncryptString(XData.ObjectToXML(data, Text.Encoding.Unicode), key)
        HostDatabase.Database.Current.Execute("INSERT INTO LuminateTransaction (TransactionType, Data, DownloadDate, LuminateID, IsEncrypted) VALUES (@p0, @p1, @p2, @p3, 1)", type, xml, Now, luminateID)
    End Sub

    ''' <summary>Opens the list of the type as the dashboard does and runs the user's steps once it is
    ''' on screen; then closes it.</summary>
    Protected Sub Run(typeGuid As String, steps As Action, Optional closeAtEnd As Boolean = True)
        Dim type As BuiltinTransactionType = If(typeGuid = GIFTS, CType(New GiftsAndRegistrationsTransactionType(_plugin), BuiltinTransactionType), New ConstituentTransactionType(_plugin))
        RunOn(Of frm_Transaction_Main)(Sub() type.ProcessTransactions(), steps, Function() CBool(Find(Of Object)("mbFormLoaded")), closeAtEnd)
    End Sub

    ''' <summary>Runs open (which shows a form of type T modally, as the program does) and the user's
    ''' steps once that form is on screen and ready with no dialog over it; then closes it. Dialogs
    ''' opened over it meanwhile get the queued answers (one with no queued answer gets OK); progress
    ''' forms are left to close.</summary>
    Protected Sub RunOn(Of T As Form)(open As Action, steps As Action, Optional ready As Func(Of Boolean) = Nothing, Optional closeAtEnd As Boolean = True)
        Dim failure As Exception = Nothing
        ' Progress forms close themselves when their work is done.
        Dim openDialog = Function() Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f IsNot _form AndAlso TypeOf f IsNot T AndAlso Not f.GetType().Name.StartsWith("ProgressForm"))
        Using stepTimer As New Timer With {.Interval = 300}, dialogTimer As New Timer With {.Interval = 200}
            AddHandler stepTimer.Tick,
                Sub()
                    _form = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                    If _form Is Nothing OrElse Not _form.Visible OrElse (ready IsNot Nothing AndAlso Not ready()) OrElse openDialog() IsNot Nothing Then Return
                    stepTimer.Stop()
                    Try
                        steps()
                    Catch ex As Exception
                        failure = If(failure, ex)
                    End Try
                    If _form.Visible AndAlso (closeAtEnd OrElse failure IsNot Nothing) Then _form.Close()
                End Sub
            Dim deadline = Now.AddMinutes(2)
            Dim seen As Form = Nothing
            AddHandler dialogTimer.Tick,
                Sub()
                    If Now > deadline OrElse failure IsNot Nothing Then
                        ' A screen left waiting on something no answer gives, or a failed step or answer,
                        ' fails the test instead of hanging it.
                        failure = If(failure, New TimeoutException("The screen was still open after two minutes: " &
                            String.Join(", ", Application.OpenForms.Cast(Of Form)().Select(Function(f) f.GetType().Name & " """ & f.Text & """"))))
                        For Each f In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                            f.Close()
                        Next
                        Return
                    End If
                    Dim dialog = openDialog()
                    ' A dialog is answered once it has stood a whole tick, waiting in its own modal loop.
                    If dialog Is Nothing OrElse dialog IsNot seen Then
                        seen = dialog
                        Return
                    End If
                    seen = Nothing
                    ' Answered after this tick, so that a dialog which the answer opens gets its own.
                    Dim answer = If(_answers.Count > 0, _answers.Dequeue(), Sub(d As Form) ClickButton(d, "OK"))
                    dialog.BeginInvoke(Sub()
                                           Try
                                               answer(dialog)
                                           Catch ex As Exception
                                               failure = If(failure, New Exception("Answering " & dialog.GetType().Name & " """ & dialog.Text & """", ex))
                                           End Try
                                       End Sub)
                End Sub
            stepTimer.Start()
            dialogTimer.Start()
            open()
        End Using
        If failure IsNot Nothing Then Throw New Exception("A step failed", failure)
    End Sub

    ''' <summary>A field or property of the form on screen, by name.</summary>
    Protected Function Find(Of T As Class)(name As String) As T
        Dim field = _form.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If field IsNot Nothing Then Return CType(field.GetValue(_form), T)
        Return CType(_form.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(_form), T)
    End Function

    Protected Function Grid(name As String) As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        Return Find(Of AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper)(name)
    End Function

    Protected Shared Sub Click(control As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {EventArgs.Empty})
    End Sub

    ''' <summary>Clicks the button of the dialog with that name or text (a message box's buttons have no name).</summary>
    Protected Shared Sub ClickButton(dialog As Form, nameOrText As String)
        Dim button = GetAll(dialog).OfType(Of Button)().First(Function(b) b.Name = nameOrText OrElse b.Text.Replace("&", "") = nameOrText)
        button.PerformClick()
    End Sub

    Protected Shared Function GetAll(control As Control) As IEnumerable(Of Control)
        Return control.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(GetAll(c)))
    End Function

    Protected Shared Sub CheckRow(grid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper, row As Integer)
        ClickCell(grid, 1, row, 1)
    End Sub

    Protected Shared Sub DoubleClickRow(grid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper, row As Integer)
        ClickCell(grid, 2, row, 2)
    End Sub

    ''' <summary>A mouse click on the cell of the grid stand-in's view, as GridTests does.</summary>
    Protected Shared Sub ClickCell(grid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper, col As Integer, row As Integer, clicks As Integer)
        Dim view = CType(CType(grid.GetOcx(), Control).Controls(0), DataGridView)
        Dim cell = view.GetCellDisplayRectangle(col - 1, row - 1, False)
        Dim e As New MouseEventArgs(MouseButtons.Left, clicks, cell.X + cell.Width \ 2, cell.Y + cell.Height \ 2, 0)
        For Each name In If(clicks = 2, {"OnMouseDown", "OnMouseUp", "OnMouseDoubleClick"}, {"OnMouseDown", "OnMouseUp", "OnMouseClick"})
            GetType(DataGridView).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(view, {e})
        Next
    End Sub
End Class
