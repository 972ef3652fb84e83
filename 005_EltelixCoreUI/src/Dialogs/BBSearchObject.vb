' Holds the find criteria shared by the find dialog and a concrete searcher, and supplies the
' text-matching rule for subclasses. The dialog reads and writes the properties, and ShowDialog
' opens it on this object. Subclasses supply Find and the column list. They can call TextMatches
' to test a value against the chosen match mode and case option.
Namespace Dialogs
Public MustInherit Class BBSearchObject

#Region "Member Variables"
    Private m_bMatchCase        As Boolean
    Private m_sFindWhat         As String
    ''' <summary>
    ''' Defaults are whole-field matching and searching all rows.
    ''' </summary>
    Private m_iFindFieldOpt     As EFindFieldOptions = EFindFieldOptions.WholeField
    Private m_iSearchDirection  As EFindFieldDirection = EFindFieldDirection.SearchAll
    ''' <summary>
    ''' -1 means no column chosen; the dialog then selects the first column.
    ''' </summary>
    Private m_iSearchCol        As Integer = -1

    ''' <summary>
    ''' Like pattern rebuilt each time FindWhat is set, used only for any-part matching.
    ''' </summary>
    Private msFindWhatPattern   As String
    Protected moSearchCols      As ArrayList

#End Region

#Region "Find Implementation"
    ''' <summary>
    ''' The dialog passes True for the first search after any criterion changes and False on
    ''' repeated clicks.
    ''' </summary>
    Public MustOverride Function Find( _
        ByVal bNewSearch As Boolean) As Boolean
#End Region

#Region "Properties"
    Public Property FindWhat() As String
        Get
            Return m_sFindWhat
        End Get
        Set(ByVal Value As String)
            m_sFindWhat = Value

            'If the user says find "*", look for blank && not blank values
            '(i.e. not as a wildcard search)
            msFindWhatPattern = m_sFindWhat.Replace("[", "[[]")
            msFindWhatPattern = msFindWhatPattern.Replace("?", "[?]")
            msFindWhatPattern = msFindWhatPattern.Replace("#", "[#]")
            msFindWhatPattern = msFindWhatPattern.Replace("*", "[*]")
            msFindWhatPattern = "*" & msFindWhatPattern & "*"
        End Set
    End Property

    Public Property MatchCase() As Boolean
        Get
            Return m_bMatchCase
        End Get
        Set(ByVal Value As Boolean)
            m_bMatchCase = Value
        End Set
    End Property

    Public Property FindOption() As EFindFieldOptions
        Get
            Return m_iFindFieldOpt
        End Get
        Set(ByVal Value As EFindFieldOptions)
            m_iFindFieldOpt = Value
        End Set
    End Property

    Public Property SearchDirection() As EFindFieldDirection
        Get
            Return m_iSearchDirection
        End Get
        Set(ByVal Value As EFindFieldDirection)
            m_iSearchDirection = Value
        End Set
    End Property

    Protected ReadOnly Property FindWhatPattern() As String
        Get
            Return msFindWhatPattern
        End Get
    End Property

    Public Overridable Property SearchColumns() As ArrayList
        Set(ByVal Value As ArrayList)
            moSearchCols = Value
        End Set
        Get
            Return moSearchCols
        End Get
    End Property

    Public Property SearchColumn() As Integer
        Set(ByVal Value As Integer)
            m_iSearchCol = Value
        End Set
        Get
            Return m_iSearchCol
        End Get
    End Property
#End Region

#Region "Implementation"
    Public Sub ShowDialog(ByVal sMsgBoxCaption As String)
    Dim dlg As New BBFindDialog(Me, sMsgBoxCaption)
        ' Blocks until the form closes; a form shown modally is not disposed on closing, so it is
        ' disposed here.
        dlg.ShowDialog()
        dlg.Dispose()
        dlg = Nothing
    End Sub

    ''' <summary>
    ''' Returns False unless the active mode matches, since the result starts as False and only
    ''' matching branches set it.
    ''' </summary>
    Protected Function TextMatches(ByVal sText As String) As Boolean
        Select Case Me.m_iFindFieldOpt
            Case EFindFieldOptions.WholeField
                ' The third argument is ignoreCase, so case is ignored when MatchCase is off.
                If String.Compare(sText, Me.FindWhat, Not Me.MatchCase) = 0 Then
                    TextMatches = True
                End If
            Case EFindFieldOptions.StartOfField
                ' Text shorter than the search string cannot start with it, so "ab" against "abc"
                ' stays False.
                If sText.Length >= Me.FindWhat.Length Then
                    If Me.MatchCase Then
                        TextMatches = sText.StartsWith(Me.FindWhat)
                    Else
                        TextMatches = sText.ToUpper.StartsWith(Me.FindWhat.ToUpper)
                    End If
                End If
            Case EFindFieldOptions.AnyPartOfField
                'Evaluate the pattern on the text (based on search options)
                If Me.MatchCase Then
                    TextMatches = sText Like Me.FindWhatPattern
                Else
                    ' Both sides are upper-cased, so the case-insensitive result does not depend
                    ' on the Option Compare setting that Like follows.
                    TextMatches = sText.ToUpper Like Me.FindWhatPattern.ToUpper
                End If
        End Select
    End Function
#End Region

End Class 'BBSearchObject
End Namespace
