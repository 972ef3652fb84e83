' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.DefaultsUI7: the screen that
' edits a default set - its name and the field values it gives (FIELD_DEFAULTS).
Imports System.Windows.Forms
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.DefaultsData7
Imports HostStandIn

Namespace Eltelix.PIA.RE7.DefaultsUI7

    Public Class CConstituentDefaultsFormClass
        Private _set As CFieldDefaultSet

        Public Sub Init(sc As IBBSessionContext, defaultSet As CFieldDefaultSet)
            _set = defaultSet
        End Sub

        ''' <summary>Shows the set; OK saves it with its field values (field number, value).</summary>
        Public Sub ShowForm(Optional modal As Boolean = True)
            Dim values = Host.Db.Query("SELECT FIELD_NUMBER, VALUE FROM FIELD_DEFAULTS WHERE SET_ID = @p0", _set.RowID)
            Using f As New Form With {.Text = "Default set", .Size = New Drawing.Size(400, 300), .StartPosition = FormStartPosition.CenterParent}
                Dim name As New TextBox With {.Dock = DockStyle.Top, .Text = CStr(_set.Fields(EFieldDefaultSetsFields.NAME))}
                Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .DataSource = values}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                f.Controls.AddRange({grid, name, ok})
                If f.ShowDialog() <> DialogResult.OK Then Return
                _set.Fields(EFieldDefaultSetsFields.NAME) = name.Text
                _set.Save()
                Host.Db.Execute("DELETE FROM FIELD_DEFAULTS WHERE SET_ID = @p0", _set.RowID)
                For Each r As DataRow In values.Rows
                    If r.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(r(0)) Then
                        Host.Db.Execute("INSERT INTO FIELD_DEFAULTS (SET_ID, FIELD_NUMBER, VALUE) VALUES (@p0, @p1, @p2)", _set.RowID, r(0), r(1))
                    End If
                Next
            End Using
        End Sub

        Public Sub CloseDown()
        End Sub
    End Class
End Namespace
