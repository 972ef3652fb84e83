Imports Eltelix.WebServices.Adapter.RE.LO.Data

Friend Class EventFilterControl
    Inherits ComboBoxFilter

    Public Sub New()

        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Reads selectedItem, which is set in the ComboBoxFilter base.
    ''' </summary>
    Public ReadOnly Property EventID As Integer
        Get
            Return selectedItem.id
        End Get
    End Property

    Friend Overrides Function GetName() As String

        Return "Event"

    End Function

    ''' <summary>
    ''' When an event is selected, ordinary gifts never pass, so only registrations remain.
    ''' </summary>
    Public Overrides Function Passes(trans As GiftTransaction) As Boolean

        'assume that when an event filter is set, it's a registration only report
        If IsActive() Then
            Return False
        End If

        Return True

    End Function

    Public Overrides Function Passes(trans As TeamRaiserRegistrationTransaction) As Boolean


        Try
            If (Not IsActive()) Then
                Return True
            End If

            ' When an event is selected, a registration without a positive REEventID cannot match
            ' it and is excluded.
            If (trans.REEventID <= 0) Then
                Return False
            End If

            Return selectedItem.id = trans.REEventID
        Catch ex As Exception
            ' Any exception, such as a failed read of selectedItem, lets the transaction pass.
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Uses the same matching rule as the TeamRaiser overload, applied to calendar event
    ''' registrations.
    ''' </summary>
    Public Overrides Function Passes(trans As LOCalendarEventRegistrationTransaction) As Boolean


        Try
            If (Not IsActive()) Then
                Return True
            End If

            If (trans.REEventID <= 0) Then
                Return False
            End If

            Return selectedItem.id = trans.REEventID
        Catch ex As Exception
            Return True
        End Try

    End Function

End Class
