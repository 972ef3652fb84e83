Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.DefaultsData7

Module modDefaults

    Private Const DO_NOT_USE_DEFAULTS = "Do not use Default Set"

    Public Sub LoadConstitDefaults(ByRef constitRec As CRecord, ByVal plugin As Plugin)
        Dim g As New CFieldDefaultServerClass
        g.Init(plugin.SessionContext)
        ' This applies the stored individual set, then closes the server object after that single
        ' use.
        g.LoadDataObjectWithDefaults(constitRec, plugin.Options.IndDefaultSetID, False)
        g.CloseDown()
        g = Nothing
    End Sub

    Public Sub LoadOrgDefaults(ByRef orgRec As CRecord, ByVal plugin As Plugin)
        Dim g As New CFieldDefaultServerClass
        g.Init(plugin.SessionContext)
        g.LoadDataObjectWithDefaults(orgRec, plugin.Options.OrgDefaultSetID, False)
        g.CloseDown()
        g = Nothing
    End Sub

    Public Sub LoadOrgDefaults(ByRef orgRec As COrganization2, ByVal plugin As Plugin)
        Dim g As New CFieldDefaultServerClass
        g.Init(plugin.SessionContext)
        g.LoadDataObjectWithDefaults(orgRec, plugin.Options.OrgDefaultSetID, False)
        g.CloseDown()
        g = Nothing
    End Sub

    ''' <summary>
    ''' An indSetID or orgSetID of -1 means "select the set saved in plugin.Options".
    ''' </summary>
    Public Sub LoadDefaults(ByRef indComboBox As ComboBox, ByRef orgComboBox As ComboBox, ByVal plugin As Plugin, Optional ByVal indSetID As Integer = -1, Optional ByVal orgSetID As Integer = -1)

        Dim individualDefaultSets As CFieldDefaultSets
        Dim organizationDefaultSets As CFieldDefaultSets
        Dim item As ComboBoxItem
        Dim index As Integer

        'Individual Defaults
        individualDefaultSets = New CFieldDefaultSetsClass
        individualDefaultSets.Init(plugin.SessionContext, EBBFieldDefaultSetTypes.Constituent)

        indComboBox.ValueMember = "ID"
        indComboBox.DisplayMember = "Name"

        indComboBox.Items.Clear()
        ' The first entry is the sentinel with ID -1. GetDefaultSettings reads -1 as "defaults
        ' disabled", and AddNew*Defaults return -1 when nothing was created.
        indComboBox.Items.Add(New ComboBoxItem(DO_NOT_USE_DEFAULTS, "-1"))
        indComboBox.Text = DO_NOT_USE_DEFAULTS

        Dim individualSetsEnumerator = CType(individualDefaultSets.GetEnumerator(), IEnumerator)

        While individualSetsEnumerator.MoveNext()

            Dim individualSet As CFieldDefaultSet = CType(individualSetsEnumerator.Current, CFieldDefaultSet)

            item = New ComboBoxItem(individualSet.Fields(EFieldDefaultSetsFields.cFieldDefaultSetsName), individualSet.Fields(EFieldDefaultSetsFields.cFieldDefaultSetsID))

            index = indComboBox.Items.Add(item)

            ' A set ID above -1, such as one just returned by AddNewIndDefaults, overrides the
            ' saved option, so a newly created set is selected in place of the stored choice.
            If indSetID > -1 Then
                If item.id = indSetID Then
                    indComboBox.SelectedIndex = index
                    indComboBox.Text = item.name
                End If
            Else
                If item.id = plugin.Options.IndDefaultSetID Then
                    indComboBox.SelectedIndex = index
                    indComboBox.Text = item.name
                End If
            End If

            item = Nothing
            ' Each set is closed as soon as its name and ID are copied into the list item.
            individualSet.CloseDown()
            individualSet = Nothing
        End While

        individualDefaultSets.CloseDown()
        individualDefaultSets = Nothing

        'Organization Defaults
        organizationDefaultSets = New CFieldDefaultSetsClass
        organizationDefaultSets.Init(plugin.SessionContext, EBBFieldDefaultSetTypes.Organization)

        orgComboBox.ValueMember = "ID"
        orgComboBox.DisplayMember = "Name"

        orgComboBox.Items.Clear()
        orgComboBox.Items.Add(New ComboBoxItem(DO_NOT_USE_DEFAULTS, "-1"))
        orgComboBox.Text = DO_NOT_USE_DEFAULTS

        For Each organizationSet As CFieldDefaultSet In organizationDefaultSets

            item = New ComboBoxItem(organizationSet.Fields(EFieldDefaultSetsFields.cFieldDefaultSetsName), organizationSet.Fields(EFieldDefaultSetsFields.cFieldDefaultSetsID))

            index = orgComboBox.Items.Add(item)

            If orgSetID > -1 Then
                If item.id = orgSetID Then
                    orgComboBox.SelectedIndex = index
                    orgComboBox.Text = item.name
                End If
            Else
                If item.id = plugin.Options.OrgDefaultSetID Then
                    orgComboBox.SelectedIndex = index
                    orgComboBox.Text = item.name
                End If
            End If

            item = Nothing
            organizationSet.CloseDown()
            organizationSet = Nothing

        Next

        organizationDefaultSets.CloseDown()
        organizationDefaultSets = Nothing

    End Sub

    Public Sub GetDefaultSettings(ByVal indCombo As ComboBox, ByVal orgCombo As ComboBox, ByRef plugin As Plugin)
        ' This throws if no item is selected, so ValidateDefaults must pass before this is called.
        plugin.Options.IndDefaultSetID = CType(indCombo.SelectedItem, ComboBoxItem).id
        ' The enabled flag is derived from the ID. For example, a selected ID of -1 stores
        ' IndDefaultsEnabled = False, and a selected ID of 12 stores True.
        plugin.Options.IndDefaultsEnabled = If(CType(indCombo.SelectedItem, ComboBoxItem).id <> -1, True, False)
        plugin.Options.OrgDefaultSetID = CType(orgCombo.SelectedItem, ComboBoxItem).id
        plugin.Options.OrgDefaultsEnabled = If(CType(orgCombo.SelectedItem, ComboBoxItem).id <> -1, True, False)
    End Sub

    Public Function ValidateDefaults(ByVal indCombo As ComboBox, ByVal orgCombo As ComboBox, ByVal plugin As Plugin) As Boolean
        ' The individual list is checked first, so only one message is shown at a time, and focus
        ' moves to the list that needs a choice.
        If indCombo.SelectedItem Is Nothing Then
            MsgBox("Please select a valid Default Set for individuals or click ""Add New"" to create a new Default Set.", , "Invalid Default Set")
            indCombo.Focus()
            Return False
        ElseIf orgCombo.SelectedItem Is Nothing Then
            MsgBox(plugin.StringLocalizer.BBString("Please select a valid Default Set for organizations or click ""Add New"" to create a new Default Set."), , "Invalid Default Set")
            orgCombo.Focus()
            Return False
        Else
            Return True
        End If
    End Function

    Public Function AddNewIndDefaults(ByVal plugin As Plugin) As Integer
        Dim cdf As New Eltelix.PIA.RE7.DefaultsUI7.CConstituentDefaultsFormClass
        Dim d As New CFieldDefaultSetClass
        d.Init(plugin.SessionContext)
        d.Fields(EFieldDefaultSetsFields.cFieldDefaultSetsType) = EBBFieldDefaultSetTypes.Constituent
        cdf.Init(plugin.SessionContext, d)
        cdf.ShowForm(True)
        ' The ID is read only after ShowForm returns. A set that was not saved has no positive ID,
        ' so -1 is returned and the caller keeps its current selection.
        Dim retVal As Integer = d.Fields(EFieldDefaultSetsFields.cFieldDefaultSetsID)
        cdf.CloseDown()
        cdf = Nothing
        d.CloseDown()
        d = Nothing
        If retVal > 0 Then
            Return retVal
        Else
            Return -1
        End If
    End Function

    Public Function AddNewOrgDefaults(ByVal plugin As Plugin) As Integer
        Dim cdf As New Eltelix.PIA.RE7.DefaultsUI7.CConstituentDefaultsFormClass
        Dim d As New CFieldDefaultSetClass
        d.Init(plugin.SessionContext)
        d.Fields(EFieldDefaultSetsFields.cFieldDefaultSetsType) = EBBFieldDefaultSetTypes.Organization
        cdf.Init(plugin.SessionContext, d)
        cdf.ShowForm(True)
        Dim retVal As Integer = d.Fields(EFieldDefaultSetsFields.cFieldDefaultSetsID)
        cdf.CloseDown()
        cdf = Nothing
        d.CloseDown()
        d = Nothing
        If retVal > 0 Then
            Return retVal
        Else
            Return -1
        End If
    End Function

End Module
