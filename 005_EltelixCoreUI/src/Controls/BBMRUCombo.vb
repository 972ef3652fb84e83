' Keeps a combo box's most-recently-used list in a per-user ini store under the section named by
' Key, and limits what can be typed to text, whole numbers or decimals within Minimum and Maximum.
' LoadItems reads the stored count and entries "1" to "n" into Items. SaveItems writes the current
' text first, then the other items, then reloads so the list shows the saved order. Both load and
' save filter every entry through isValidEntry, and the TextChanged handler uses the same test to
' undo invalid typing. Key and Type should be set before loading or saving, since they choose the
' section and the filter.
Namespace Controls

    Public Class BBMRUCombo
        Inherits ComboBox
        Private Const MRUEntries As String = "ComboEntries"
        Private mlMaxEntries As Integer = 10
        Private mlMinimum As Integer = 1
        Private mlMaximum As Integer = 99999999
        Private msMRUKey As String
        Private meMRUType As MRUType
        Private m_oUserIni As Eltelix.Core.Settings.UserIni
        Private msLastValid As String = ""
        Public Sub New(Optional ByVal MRUKey As String = "", Optional ByVal MRUType As MRUType = MRUType.TextValue)
            MyBase.New()
            msMRUKey = MRUKey
            meMRUType = MRUType
            Select Case meMRUType
                Case MRUType.IntegerValue
                    ' Caps typing at the digit count of the maximum, so 99999999 gives 8. Only the
                    ' integer type sets this here; the Maximum setter sets it for every type but decimal.
                    MaxLength = Len(CStr(mlMaximum))
                Case MRUType.TextValue

                Case MRUType.DecimalValue

            End Select
        End Sub
        Public Enum MRUType
            TextValue
            IntegerValue
            DecimalValue
        End Enum
        Public Property Key() As String
            Get
                Return msMRUKey
            End Get
            Set(ByVal Value As String)
                msMRUKey = Value
            End Set
        End Property
        Public Property Type() As MRUType
            Get
                Return meMRUType
            End Get
            Set(ByVal Value As MRUType)
                ' Changing the type here does not update MaxLength or recheck the items already in
                ' the list; the new rules apply from the next load, save or text change.
                meMRUType = Value
            End Set
        End Property
        Public Property MaxEntries() As Integer
            Get
                Return mlMaxEntries
            End Get
            Set(ByVal Value As Integer)
                mlMaxEntries = Value
            End Set
        End Property
        Public Property Minimum() As Integer
            Get
                Return mlMinimum
            End Get
            Set(ByVal Value As Integer)
                mlMinimum = Value
            End Set
        End Property
        Public Property Maximum() As Integer
            Get
                Return mlMaximum
            End Get
            Set(ByVal Value As Integer)
                mlMaximum = Value
                If meMRUType <> MRUType.DecimalValue Then MaxLength = Len(CStr(mlMaximum))
            End Set
        End Property

        Public Sub LoadItems()
            LoadMRUInfo()
        End Sub
        ''' <summary>
        ''' The reload after saving rebuilds Items in stored order, so the text just saved becomes
        ''' the first item and is selected.
        ''' </summary>
        Public Sub SaveItems()
            SaveMRUInfo()
            LoadMRUInfo()
        End Sub
        Private Sub LoadMRUInfo()
            Dim i As Integer, lFound As Integer, lTemp As Integer = -1
            Dim oUserIni As Eltelix.Core.Settings.UserIni
            Dim sTemp As String
            With Me
                .BeginUpdate()
                .Items.Clear()
                Try
                    oUserIni = GetUserIni()
                    ' The count is stored under the "ComboEntries" name; a missing value gives the
                    ' default 0, so the list stays empty.
                    lFound = oUserIni.GetIni(msMRUKey, MRUEntries, 0)
                    If lFound > 0 Then
                        ' Reads no more than MaxEntries entries even if more are stored; with a
                        ' stored count of 15 and MaxEntries 10, only entries "1" to "10" are read.
                        For i = 1 To IIf(lFound < mlMaxEntries, lFound, mlMaxEntries)
                            sTemp = oUserIni.GetIni(msMRUKey, i.ToString, "")
                            ' Empty, invalid and exactly duplicated entries are dropped, so Items
                            ' can hold fewer entries than the stored count.
                            If Len(sTemp) > 0 And isValidEntry(sTemp) Then
                                If Not .Items.Contains(sTemp) Then
                                    .Items.Add(sTemp)
                                End If
                            End If
                        Next i
                        .SelectedIndex = 0
                    End If
                Catch ex As Exception

                Finally
                    .EndUpdate()
                End Try
            End With
        End Sub

        Private Sub SaveMRUInfo()
            With Me
                Dim iNewCount As Integer = 0
                Dim sTextToSave As String
                Dim sTemp As String

                .BeginUpdate()
                Try
                    Dim oUserIni As Eltelix.Core.Settings.UserIni
                    oUserIni = GetUserIni()
                    ' The upper-case copy is used only for comparing; entry "1" is written with
                    ' the text as typed.
                    sTextToSave = .Text.ToUpper
                    If Not sTextToSave Is Nothing Then
                        If sTextToSave.Length > 0 Then
                            If isValidEntry(sTextToSave) Then
                                oUserIni.PutIni(msMRUKey, "1", .Text)
                                iNewCount = 1
                            End If
                        End If
                    End If

                    'write out the rest of the MRU entries
                    For Each sTemp In .Items
                        ' Skips items that match the current text regardless of case. With
                        ' MaxEntries 3, text "c" and items a, C, b, d, this writes 1=c, 2=a, 3=b
                        ' and a count of 3.
                        If sTemp.ToUpper.CompareTo(sTextToSave) <> 0 Then
                            'only save valid values to the ini file less than the max number of
                            'entries
                            If isValidEntry(sTemp) AndAlso iNewCount < mlMaxEntries Then
                                iNewCount += 1
                                oUserIni.PutIni(msMRUKey, iNewCount.ToString, sTemp)
                            End If
                        End If
                    Next

                    'write back the final count of how many items we saved
                    oUserIni.PutIni(msMRUKey, MRUEntries, iNewCount)
                Catch ex As Exception

                Finally
                    .EndUpdate()
                End Try
            End With
        End Sub

        Private Function isValidEntry(ByVal sVal As String) As Boolean
            Dim lVal As Long
            Dim dVal As Decimal
            Select Case meMRUType
                Case MRUType.IntegerValue
                    ' Accepts only digit strings that start or end with a nonzero digit, so "0"
                    ' and "" fail while "10" and "05" pass; the parse then applies the range, so
                    ' "100000000" fails against the default maximum.
                    If System.Text.RegularExpressions.Regex.IsMatch(sVal, "^[0-9]*[1-9]+$|^[1-9]+[0-9]*$") Then
                        isValidEntry = True
                    End If
                    If isValidEntry = True Then
                        isValidEntry = Long.TryParse(sVal, lVal) AndAlso lVal >= mlMinimum AndAlso lVal <= mlMaximum
                    End If
                ' The pattern needs at least one nonzero digit and allows one dot, so "0.0" fails
                ' while "5." and ".5" pass; parsing uses the invariant culture, so the dot is
                ' always the separator.
                Case MRUType.DecimalValue
                    ' The range test uses the exact value, so with Minimum 1 both "0.6" and
                    ' "0.4" fail.
                    If System.Text.RegularExpressions.Regex.IsMatch(sVal, "(^\d*\.?\d*[1-9]+\d*$)|(^[1-9]+\d*\.\d*$)") Then
                        isValidEntry = True
                    End If
                    If isValidEntry = True Then
                        isValidEntry = Decimal.TryParse(sVal, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, dVal) AndAlso dVal >= mlMinimum AndAlso dVal <= mlMaximum
                    End If
                ' Text entries are never filtered; for the numeric types the function stays False
                ' unless both tests pass.
                Case MRUType.TextValue
                    isValidEntry = True
            End Select
        End Function

        ''' <summary>
        ''' The ini name comes from the app domain's friendly name with backslashes turned into
        ''' dots, or "BB.Net" when that name is empty.
        ''' </summary>
        Private Function GetUserIni() As Eltelix.Core.Settings.UserIni
            If m_oUserIni Is Nothing Then
                Dim sEXEName As String
                sEXEName = System.AppDomain.CurrentDomain.FriendlyName
                If Len(sEXEName) = 0 Then
                    sEXEName = "BB.Net"
                Else
                    sEXEName = Replace(sEXEName, "\", ".")
                End If
                Return New Eltelix.Core.Settings.UserIni(sEXEName)
            Else
                Return m_oUserIni
            End If
        End Function
        ''' <summary>
        ''' Entering the box selects all its text so typing replaces it.
        ''' </summary>
        Private Sub HandleSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
            SelectAll()
        End Sub

        Private Sub HandleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
            Dim c As Control = CType(sender, Control)
            ' A right click moves focus here first, which also runs the select-all on Enter.
            If e.Button = MouseButtons.Right Then
                If c.CanFocus Then c.Focus()
            End If
            c = Nothing
        End Sub

        Dim mbIgnoreTextChange As Boolean
        Private Sub HandleTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
            If mbIgnoreTextChange Then Exit Sub

            ' Invalid text is replaced with the last valid value if it still passes, otherwise
            ' cleared, and the caret goes to the end. For the numeric types an empty box counts as
            ' invalid, so deleting everything brings back the last valid number.
            If Not isValidEntry(Me.Text) Then
                If isValidEntry(msLastValid) Then
                    Me.Text = msLastValid
                Else
                    Me.Text = ""
                End If
                Me.SelectionStart = Me.Text.Length
            End If
            ' Remembers the accepted text so a later invalid edit can be undone to it.
            If isValidEntry(Me.Text) Then msLastValid = Me.Text
            mbIgnoreTextChange = False
        End Sub

    End Class
End Namespace
