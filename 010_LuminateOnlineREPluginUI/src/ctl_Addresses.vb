Option Explicit On
Option Strict On

Imports PieCoreBB = Eltelix.PIA.RE7.BBInterfaces
Imports PIA_RELib7 = Eltelix.PIA.RE7.RELibB
Imports PIA_RELib7UI = Eltelix.PIA.RE7.RELibUI
Imports System.ComponentModel

Public Class ctl_Addresses
    Inherits ctlPluginOptionBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "event handlers"
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        ' The saved entry ID is passed in so it is shown as the current choice.
        CodeTable.LoadCodeTableDD(Plugin, ComboBox1, PieCoreBB.ECodeTableNumbers.AddressInfoSource, Options.AddressCodeTableEntryID)
        lblTop.Text = "Select an address info source to apply to all new and updated addresses from Luminate Online."
    End Sub

    Private Sub ComboBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ComboBox1.Validating
        ' Cancelling keeps focus in the combo box until the text is empty, already exists, or is
        ' added.
        e.Cancel = Not ValidateCode()

    End Sub
#End Region

#Region "privates"
    Private Function ValidateCode() As Boolean
        Return CodeTable.Validate(Plugin, ComboBox1, PieCoreBB.ECodeTableNumbers.AddressInfoSource, "address info source")
    End Function


#End Region

#Region "Inherited Methods"
    Public Overrides Sub Save()
        ' This stores the ID that matches the trimmed text. LoadCodeTableDD only preselects an
        ' entry when this value is above zero.
        Options.AddressCodeTableEntryID = CInt(Me.Plugin.CodeTableServer.GetTableEntryID(Trim(Me.ComboBox1.Text), PieCoreBB.ECodeTableNumbers.AddressInfoSource, False))
    End Sub

    Public Overrides Sub Closedown()

    End Sub

    ''' <summary>
    '''  Does an invalid field check and puts focus the control
    ''' </summary>
    ''' <returns>
    ''' True = give focus to a control or stop save
    ''' False = proceed
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function IsInvalid() As Boolean
        ' Saving runs the same check as leaving the field, so unknown text cannot be saved without
        ' the add prompt.
        If Not ValidateCode() Then
            ComboBox1.Focus()
            Return True
        Else
            Return False
        End If
    End Function

#End Region
End Class
