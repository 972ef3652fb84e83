' Builds a scheduling wizard on the BBPanelDialog base: AddPanels registers eight panels in the
' order Back and Next step through them. The form's Load event and every click on the three
' frequency radio buttons call SetupPanels. SetupPanels reads which button is checked and shows
' the matching Daily, Weekly or Monthly panel while hiding the other two. The Daily Frequency and
' Duration panels are never shown or hidden here.
Option Explicit On 
Option Strict On
Imports System.ComponentModel.Design
Imports Eltelix.CoreUI.Dialogs
Namespace Wizards
Public Class ScheduleForm
    Inherits Eltelix.CoreUI.Dialogs.BBPanelDialog

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Setup "

    ''' <summary>
    ''' Each AddPanel call returns an object whose properties the With block sets. The six middle
    ''' panels get a title and an empty description.
    ''' </summary>
    Public Overrides Sub AddPanels()
        'Add panel object to the colection. 

        'ORDER IS ESSENTIAL
        'THE PANELS ARE CYCLED THROUGH USING THE BACK AND NEXT BUTTONS
        'IN THE ORDER IN WHICH THEY ARE ADDED TO THE COLLECTION

        '-----------------------------------------------------
        ' Introduction Panel
        '-----------------------------------------------------

        With AddPanel(Me.IntroductionPanel)
            ' The introduction and finish panels are the only two with ShowTopPanel set to False,
            ' and neither is given a title.
            .ShowTopPanel = False
        End With

        '-----------------------------------------------------
        ' Frequency Panel
        '-----------------------------------------------------
        With AddPanel(FrequencyPanel)
            .Title = "Frequency"
            .Description = ""
        End With

        '-----------------------------------------------------
        ' Daily Panel
        '-----------------------------------------------------
        With AddPanel(DailyPanel)
            .Title = "Daily"
            .Description = ""
        End With

        '-----------------------------------------------------
        ' Weekly Panel
        '-----------------------------------------------------
        With AddPanel(WeeklyPanel)
            .Title = "Weekly"
            .Description = ""
        End With

        '-----------------------------------------------------
        ' Monthly Panel
        '-----------------------------------------------------
        With AddPanel(MonthlyPanel)
            .Title = "Monthly"
            .Description = ""
        End With

        '-----------------------------------------------------
        ' Daily Frequency Panel
        '-----------------------------------------------------
        With AddPanel(DailyFrequencyPanel)
            .Title = "Daily Frequency"
            .Description = ""
        End With

        '-----------------------------------------------------
        ' Duration Panel
        '-----------------------------------------------------
        With AddPanel(DurationPanel)
            .Title = "Duration"
            .Description = ""
        End With

        '-----------------------------------------------------
        ' Finish Panel
        '-----------------------------------------------------
        With AddPanel(Me.FinishPanel)
            .ShowTopPanel = False
        End With

    End Sub


#End Region

#Region "private methods"


    ''' <summary>
    ''' The three radio buttons share one handler, so a click on any of them re-runs SetupPanels.
    ''' </summary>
    Private Sub FrequencyEventHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles FrequencyDailyRadioButton.Click, FrequencyWeeklyRadioButton.Click, FrequencyMonthlyRadioButton.Click
        SetupPanels()
    End Sub
    ''' <summary>
    ''' The branches are checked in order, so Daily wins if more than one button reads as checked.
    ''' For example, with Weekly checked, Daily and Monthly are hidden and Weekly is shown. If none
    ''' is checked, no branch runs and the panels keep their current state.
    ''' </summary>
    Private Sub SetupPanels()
        If FrequencyDailyRadioButton.Checked Then
            Me.ShowPanel(DailyPanel)
            Me.HidePanel(WeeklyPanel)
            Me.HidePanel(MonthlyPanel)
        ElseIf FrequencyWeeklyRadioButton.Checked Then
            Me.HidePanel(DailyPanel)
            Me.ShowPanel(WeeklyPanel)
            Me.HidePanel(MonthlyPanel)
        ElseIf FrequencyMonthlyRadioButton.Checked Then
            Me.HidePanel(DailyPanel)
            Me.HidePanel(WeeklyPanel)
            Me.ShowPanel(MonthlyPanel)
        End If
    End Sub

    ''' <summary>
    ''' Running SetupPanels on Load makes panel visibility match the buttons' initial checked state
    ''' before any click.
    ''' </summary>
    Private Sub ScheduleForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetupPanels()
    End Sub
#End Region

End Class
End Namespace
