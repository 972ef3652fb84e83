Option Explicit On
Option Strict On

Imports PIA_RELib7 = Eltelix.PIA.RE7.RELibB
Imports PIA_RELib7UI = Eltelix.PIA.RE7.RELibUI
Imports PieCoreBB = Eltelix.PIA.RE7.BBInterfaces
Imports System.Runtime.InteropServices
Imports System.ComponentModel
<System.CLSCompliant(False)> _
Public Class ctl_ConstitMatching
    Inherits ctlPluginOptionBase


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lblTop.Text = "Select the fields to use as default search criteria for constituent matching."
    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        LoadFields()
    End Sub

    Public Sub LoadFields()
        'add new checkboxes for each column that is not being used used by luminate online.
        BuildSearchFields()

        'mark the new fields below as checked by default (or not)
        If Options.ConstitMatchingSearchFields Is Nothing Then
            ' Exact match is on by default until settings have been saved once.
            CheckBoxMatchExact.Checked = True
        Else
            CheckBoxMatchExact.Checked = Options.ConstituentSearchFieldIsChecked(9999)
        End If

        ' Deceased and inactive are stored in the same search-field table under IDs 9997 and 9998,
        ' the same IDs SaveSearchFields writes.
        CheckBoxDeceased.Checked = Options.ConstituentSearchFieldIsChecked(9997)
        CheckBoxInactive.Checked = Options.ConstituentSearchFieldIsChecked(9998)

    End Sub

    Private Sub BuildSearchFields()

        'create a new checkbox for each constituent field
        Dim checkBox As CheckBox
        ' The first checkbox keeps its default Top. Each later one is placed at the Bottom of the
        ' one before, so they stack in the order of ConstituentSearchFields.
        Dim checkBoxTop As Integer = 0

        'add the rest of the constituent fields to a separate panel
        For Each fieldID As ConstituentDataProvider.EConstituentFieldsDorrivo In DorrivoSearch.ConstituentSearchFields
            
            ' This field never gets a checkbox.
            If fieldID = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldEducationClassof Then
                'ignore this field
            Else
                checkBox = New CheckBox()
                With checkBox
                    ' The name holds the numeric field ID, and SaveSearchFields parses it back
                    ' with CInt. Any control in Panel1 with a non-numeric name would break saving.
                    .Name = CStr(CInt(fieldID))
                    .Text = DorrivoSearch.SearchFieldCaption(fieldID, SessionContext)
                    .AutoSize = True

                    'check the value if it is already saved, otherwise set a default value
                    If Options.ConstitMatchingSearchFields IsNot Nothing Then
                        .Checked = Options.ConstituentSearchFieldIsChecked(fieldID)
                    Else
                        'default setting for constituent matching
                        Select Case fieldID
                            ' With no saved settings, only first name, last name and
                            ' phone-or-email are checked.
                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioFirstName, ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioLastName, ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPhoneOrEmail
                                .Checked = True
                        End Select
                    End If

                    'position the checkbox inside of the panel
                    .Left = 3
                    If checkBoxTop > 0 Then .Top = checkBoxTop
                    checkBoxTop = .Bottom 
                End With
                Panel1.Controls.Add(checkBox)
            End If

        Next

        'save new default values
        If Options.ConstitMatchingSearchFields Is Nothing Then
            ' Defaults are written on first load, so later loads take the saved-settings branch.
            ' Save fills Options first, then Options.Save stores it.
            CheckBoxMatchExact.Checked = True
            Save()
            Options.Save()
        End If

    End Sub

    Private Function BuildSettingsTable() As DataTable
        'define the schema of the datatable
        Dim oTable As New DataTable With {.TableName = "ConstituentMatchingSearchFields"}
        oTable.Columns.Add("FIELDID", GetType(Integer))
        oTable.Columns.Add("CHECKED", GetType(Boolean))
        Return oTable
    End Function

    Private Sub AddFieldToTable(ByRef oTable As DataTable, oFld As Integer, bChecked As Boolean)
        Dim oRow As DataRow
        oRow = oTable.NewRow()
        oRow("FIELDID") = oFld
        oRow("CHECKED") = bChecked
        oTable.Rows.Add(oRow)
    End Sub

    Private Sub SaveSearchFields()
        Dim oTable As DataTable
        oTable = BuildSettingsTable()

        Dim fldId As ConstituentDataProvider.EConstituentFieldsDorrivo
        For Each oCtl As Control In Panel1.Controls
            If TypeOf oCtl Is CheckBox Then
                With CType(oCtl, CheckBox)
                    fldId = CType(CInt(.Name), ConstituentDataProvider.EConstituentFieldsDorrivo)
                    AddFieldToTable(oTable, fldId, .Checked)

                    If fldId = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPrimaryEducationClassOf Then
                        ' EFldPrimaryEducationClassOf also writes field ID 52 with the same
                        ' checked state.
                        AddFieldToTable(oTable, 52, .Checked)
                    End If
                End With
            End If
        Next
        ' These IDs must match the ones LoadFields reads back.
        AddFieldToTable(oTable, 9999, CheckBoxMatchExact.Checked)
        AddFieldToTable(oTable, 9997, CheckBoxDeceased.Checked)
        AddFieldToTable(oTable, 9998, CheckBoxInactive.Checked)

        Options.ConstitMatchingSearchFields = oTable
    End Sub


    Public Overrides Sub Save()
        'save the data from the table to a relib parameter 
        SaveSearchFields()
    End Sub

    Public Overrides Function IsInvalid() As Boolean
        Return False
    End Function
End Class
