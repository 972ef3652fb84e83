''' <summary>
''' Holds the constituent filters in one list and drives them together. The constructor registers
''' the date control and the has-gift control, then calls Setup on each. Apply saves every filter,
''' Reload calls Setup on every filter, and Reset calls Reset then Setup. The read-only properties
''' find a particular control in the list by reference and report its saved state. Passes sends only
''' ConstituentTransaction objects to PassesConstit, which requires every active filter to pass.
''' </summary>
Public Class ConstituentFilterControl
    Inherits GenericFilterControl

    ''' <summary>
    ''' List order sets the order of saving, setup and evaluation. PassesConstit stops at the first
    ''' active filter that rejects.
    ''' </summary>
    Private filters As New List(Of IConstitFilter)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        'NOTE, when adding different filters add them to this list
        filters.Add(Me.DateFilterControl)
        ' Any filter left out of this list is never saved, reset, counted or evaluated.
        filters.Add(Me.ConstitHasGiftFilterControl)
        For Each f As IConstitFilter In filters
            f.Setup()
        Next
    End Sub
    Public ReadOnly Property StartDate() As Date
        Get
            For Each f As IConstitFilter In filters
                If f Is Me.DateFilterControl Then
                    ' The date control is found by identity. Its saved start date is converted to
                    ' a string and then back to a Date.
                    Return CDate(CType(f, DateFilterControl).startDate.ToString())
                End If
            Next
            Return New Date(CLng("1/1/2001"))
        End Get
    End Property
    Public ReadOnly Property EndDate() As Date
        Get
            For Each f As IConstitFilter In filters
                If f Is Me.DateFilterControl Then
                    Return CDate(CType(f, DateFilterControl).endDate.ToString())
                End If
            Next
            Return New Date(CLng("1/1/2001"))
        End Get
    End Property
    ''' <summary>
    ''' True when the date control is not in the list.
    ''' </summary>
    Public ReadOnly Property AllDates() As Boolean
        Get
            For Each f As IConstitFilter In filters
                If f Is Me.DateFilterControl Then
                    Return CType(f, DateFilterControl).allDates
                End If
            Next
            Return True
        End Get
    End Property
    Enum GiftStatus
        All = 1
        WitGifts = 2
        WithoutGifts = 3
        None = 4
    End Enum
    ''' <summary>
    ''' Reads the saved flags, not the live checks. For example, withGifts True and withoutGifts
    ''' False give WitGifts. Both True give All, and both False give None.
    ''' </summary>
    Public ReadOnly Property WithGifts() As GiftStatus
        Get
            For Each f As IConstitFilter In filters
                If f Is Me.ConstitHasGiftFilterControl Then
                    Dim g As ConstitHasGiftFilterControl = CType(f, ConstitHasGiftFilterControl)
                    If g.withGifts And g.withoutGifts Then
                        Return GiftStatus.All
                    ElseIf g.withGifts Then
                        Return GiftStatus.WitGifts
                    ElseIf g.withoutGifts Then
                        Return GiftStatus.WithoutGifts
                    Else
                        Return GiftStatus.None
                    End If
                End If
            Next
            Return GiftStatus.All
        End Get
    End Property
    ''' <summary>
    ''' The saved user-pass flag, or False when the has-gift control is not in the list.
    ''' </summary>
    Public ReadOnly Property PasswordUpdate() As Boolean
        Get
            For Each f As IConstitFilter In filters
                If f Is Me.ConstitHasGiftFilterControl Then
                    Return CType(f, ConstitHasGiftFilterControl).withUserPassFilter
                End If
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Commits each control's on-screen choices into its saved state. IsActive and Passes read that
    ''' saved state.
    ''' </summary>
    Public Overrides Sub Apply_Click()
        For Each f As IConstitFilter In filters
            f.Save()
        Next
    End Sub
    ''' <summary>
    ''' Counts the filters whose saved state is active. Two registered filters give a result from 0
    ''' to 2.
    ''' </summary>
    Public Overrides Function GetNumActiveFilters() As Integer
        Dim n As Integer = 0
        For Each f As IConstitFilter In filters
            If f.IsActive() Then
                n = n + 1
            End If
        Next
        Return n
    End Function
    Public Overrides Sub Reload()
        For Each f As IConstitFilter In filters
            f.Setup()
        Next
    End Sub
    Public Overrides Sub Reset()
        For Each f As IConstitFilter In filters
            ' Setup follows Reset so that the controls show the restored defaults.
            f.Reset()
            f.Setup()
        Next
    End Sub

    Public Overrides Function Passes(ByVal trans As Object) As Boolean
        ' The exact type is compared, so a subclass of ConstituentTransaction is not matched. That
        ' subclass, like any other type, passes.
        If trans.GetType() = GetType(Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction) Then
            Return PassesConstit(CType(trans, Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction))
        End If
        Return True
    End Function

    Friend Function PassesConstit(ByVal trans As Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction) As Boolean
        For Each f As IConstitFilter In filters
            ' An exception thrown by IsActive or Passes is swallowed, so that filter is skipped
            ' and the loop goes on.
            Try
                If f.IsActive() Then
                    If Not f.Passes(trans) Then
                        Return False
                    End If
                End If
            Catch ex As Exception

            End Try
        Next

        ' Reached when no active filter rejected, including when every filter is inactive.
        Return True
    End Function

End Class
