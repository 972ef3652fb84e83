''' <summary>
''' Routes UI status text and progress through a single module-wide event: every UpdateUIStatus and
''' UpdateUIStatusWithProgress overload builds an args object and funnels it into the one overload
''' that raises StatusUpdate. Because the event lives on a module, each subscriber receives every
''' update raised anywhere in the program. Progress updates travel as StatusUpdateWithProgressArgs,
''' a subclass, so handlers must type-check the args to read the range. Cancellation is a round
''' trip: a handler sets Cancel on the same args object, and the caller reads it back once
''' RaiseEvent returns.
''' </summary>
Public Module Status
    'UI update status event
    Public Delegate Sub StatusUpdateHandler(ByVal sender As Object, ByVal args As StatusUpdateArgs)

    ''' <summary>
    ''' Shared by the whole program; handlers attach here and receive both plain and progress args
    ''' through the base args type.
    ''' </summary>
    Public Event StatusUpdate As StatusUpdateHandler

    Public Sub UpdateUIStatus(ByVal Args As StatusUpdateArgs)
        If Not Args Is Nothing Then
            ' The sender is always Nothing, so handlers can only learn about the update from the
            ' args.
            RaiseEvent StatusUpdate(Nothing, Args)
        End If
    End Sub

    Public Sub UpdateUIStatus(ByVal sMessage As String)
        ' A plain message does not offer cancellation, so the handler's Cancel value is never read
        ' back.
        UpdateUIStatus(New StatusUpdateArgs(sMessage, False))
    End Sub

    Public Sub ResetStatusWithProgress()
        ResetStatusWithProgress("")
    End Sub

    Public Sub ResetStatusWithProgress(ByVal sMessage As String)
        ' A zero range with zero value, for example min 0, max 0, current 0, is how callers clear
        ' a progress display.
        UpdateUIStatusWithProgress(sMessage, False, 0, 0, 0)
    End Sub

    Public Sub UpdateUIStatusWithProgress(ByVal sMessage As String, _
                                    ByVal bCancel As Boolean, ByVal MinVal As Integer, _
                                    ByVal MaxVal As Integer, ByVal CurVal As Integer)
        UpdateUIStatus(New StatusUpdateWithProgressArgs(sMessage, bCancel, MinVal, MaxVal, CurVal))
    End Sub

    Public Sub UpdateUIStatusWithProgress(ByVal sMessage As String, ByVal MinVal As Integer, _
                         ByVal MaxVal As Integer, ByVal CurVal As Integer)
        UpdateUIStatus(New StatusUpdateWithProgressArgs(sMessage, False, MinVal, MaxVal, CurVal))
    End Sub

    Public Sub UpdateUIStatusWithProgress(ByVal sMessage As String, ByVal Pct As Single)
        ' The fraction is scaled to a 0 to 100 range by the args constructor, so 0.25 becomes a
        ' value of 25.
        UpdateUIStatus(New StatusUpdateWithProgressArgs(sMessage, Pct))
    End Sub

    Public Sub UpdateUIStatus(ByVal sMessage As String, ByRef bCancel As Boolean)
        'The cancel button is based on the existence of a handler.
        'If there is no handler, no cancel button will be provided
        'and the cancel value will be returned as false, even if
        'a value is passed in.
        If Not StatusUpdateEvent Is Nothing Then
            ' StatusUpdateEvent is the delegate field Visual Basic keeps behind the StatusUpdate
            ' event; it is Nothing when no handler is attached, which is what the test above
            ' checks.
            Dim updateArgs As New StatusUpdateArgs(sMessage, True)
            UpdateUIStatus(updateArgs)
            ' RaiseEvent calls the handlers synchronously, so any Cancel a handler set is already
            ' on updateArgs; AllowCancel is True here, so the getter passes it through.
            bCancel = updateArgs.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Carries the message plus a cancel flag that handlers may set; the flag only reads back when
    ''' AllowCancel is True.
    ''' </summary>
    Public Class StatusUpdateArgs
            Inherits EventArgs

        Private msMessage As String
        Private mbAllowCancel As Boolean
        Private mbCancel As Boolean

        Public Sub New(ByVal sMessage As String, ByVal bAllowCancel As Boolean)
            msMessage = sMessage
            mbAllowCancel = bAllowCancel
        End Sub

        Public Property Message() As String
            Get
                Return msMessage
            End Get
            Set(ByVal Value As String)
                msMessage = Value
            End Set
        End Property

        Public Property AllowCancel() As Boolean
            Get
                Return mbAllowCancel
            End Get
            Set(ByVal Value As Boolean)
                mbAllowCancel = Value
            End Set
        End Property

        Public Property Cancel() As Boolean
            Get
                If mbAllowCancel Then
                    Return mbCancel
                Else
                    ' Nothing converts to False for a Boolean, so a Cancel set by a handler is
                    ' hidden whenever cancellation was not offered.
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As Boolean)
                mbCancel = Value
            End Set
        End Property
    End Class

    Public Class StatusUpdateWithProgressArgs
            Inherits StatusUpdateArgs

        Private mMin As Integer
        Private mMax As Integer
        Private mVal As Integer

        ''' <summary>
        ''' Resets the text and the range but leaves AllowCancel and Cancel as they were.
        ''' </summary>
        Public Sub Clear()
            Message = ""
            mMax = 0
            mMin = 0
            mVal = 0
        End Sub

        Public Property ProgressMin() As Integer
            Get
                Return mMin
            End Get
            Set(ByVal Value As Integer)
                mMin = Value
            End Set
        End Property

        Public Property ProgressMax() As Integer
            Get
                Return mMax
            End Get
            Set(ByVal Value As Integer)
                mMax = Value
            End Set
        End Property

        Public Property ProgressValue() As Integer
            Get
                Return mVal
            End Get
            Set(ByVal Value As Integer)
                mVal = Value
            End Set
        End Property

        Public Sub New(ByVal sMessage As String, ByVal Pct As Single)
            ' CInt rounds the scaled value, so 0.456 gives 45.6, which becomes 46; a fraction
            ' above 1, such as 1.5, gives 150, which the other constructor then caps at 100.
            MyClass.New(sMessage, False, 0, 100, CInt(Pct * 100))
        End Sub

        Public Sub New(ByVal sMessage As String, ByVal bAllowCancel As Boolean, _
                        ByVal MinVal As Integer, ByVal MaxVal As Integer, ByVal CurrentVal As Integer)
            MyBase.New(sMessage, bAllowCancel)
            ' Min and Max are ordered here, so passing 10 and 0 still yields the range 0 to 10.
            mMin = Math.Min(MinVal, MaxVal)
            mMax = Math.Max(MinVal, MaxVal)
            ' The current value is capped at the max only; a value below the min is kept as given.
            mVal = Math.Min(CurrentVal, mMax)
        End Sub
    End Class
End Module
