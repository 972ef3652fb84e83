' Lets the user pick one database on a caller-supplied SQL Server connection, after filtering the
' server's databases by an include list of physical file names and an exclude list of logical
' names. Connection must be set before the form loads, since Load reads its server name. The first
' activation fetches the databases through SQLDatabases into moDBList in the same order as the
' list box, so a list index maps straight to its SQLDBInfo for DatabaseInfo.
Imports System
Imports Eltelix.Core.MSSQL
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.IO

Namespace Dialogs.MSSQL
	Public Class SQLServerDatabaseForm
		Inherits BBDialog

		''' <summary>
		''' An empty include list admits every database; an empty exclude list rejects none.
		''' </summary>
		Private moIncludeList As ArrayList = New ArrayList()
		Private moExcludeList As ArrayList = New ArrayList()
		Private msDatabaseName As String
		Private msDatabasePath As String
		Private moConnection As SqlConnection
		Private moToolTip As ToolTip = New ToolTip()
		Private moDBList As ArrayList = New ArrayList()

		Public WriteOnly Property Connection() As SqlConnection
            Set(ByVal Value As SqlConnection)
                moConnection = Value
            End Set
		End Property

		Public ReadOnly Property DatabaseInfo() As SQLDatabases.SQLDBInfo
            Get
                If DatabaseLst.SelectedIndex >= 0 Then
                    Return CType(moDBList(DatabaseLst.SelectedIndex), SQLDatabases.SQLDBInfo)
                End If
            End Get
		End Property

		Public Property IncludeDatabaseList() As ArrayList
			Get
				Return moIncludeList
			End Get
			Set(ByVal Value As ArrayList)
				moIncludeList = Value
			End Set
		End Property

		Public Property ExcludeDatabaseList() As ArrayList
			Get
				Return moExcludeList
			End Get
			Set(ByVal Value As ArrayList)
				moExcludeList = Value
			End Set
		End Property

		Private Function includeDatabase(ByVal sPhysicalFile As String) As Boolean
            If Not moIncludeList Is Nothing Then
                If moIncludeList.Count = 0 Then
                    Return True
                End If

                ' Only the file part of the physical path is compared, so an entry "Sales.mdf"
                ' matches "D:\Data\Sales.mdf" in any folder.
                If moIncludeList.Contains(Path.GetFileName(sPhysicalFile)) Then
                    Return True
                End If
            End If
		End Function

		Private Function excludeDatabase(ByVal sName As String) As Boolean
            If Not moExcludeList Is Nothing Then
                If moExcludeList.Count = 0 Then
                    Return False
                End If

                ' Unlike the include test, this compares the logical database name rather than the
                ' file.
                If moExcludeList.Contains(sName) Then
                    Return True
                End If
            End If
		End Function

		Private Sub enableControls()
            If moConnection Is Nothing Then
                OKBtn.Enabled = False
            Else
                OKBtn.Enabled = (DatabaseLst.SelectedIndex >= 0)
            End If
		End Sub

		Private Sub loadDatabases()
            Dim oDB As New SQLDatabases(moConnection)
            Dim oDBInfo As SQLDatabases.SQLDBInfo
            Dim oDatabases As ArrayList
            Dim oException As SqlException

            Try
                moDBList.Clear()
                ' The connection is switched to master before listing and is left on master
                ' afterwards.
                moConnection.ChangeDatabase("master")

                oDatabases = oDB.List

                For Each oDBInfo In oDatabases
                    ' And evaluates both tests for every entry; a database is kept only if it
                    ' passes the include test and is not named in the exclude list.
                    If includeDatabase(oDBInfo.FileName) And Not excludeDatabase(oDBInfo.Name) Then
                        moDBList.Add(oDBInfo)
                    End If
                Next
            Catch oException
                MessageBox.Show(oException.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            With DatabaseLst
                .Items.Clear()

                For Each oDBInfo In moDBList
                    .Items.Add(oDBInfo.Name)
                Next

                If .Items.Count > 0 Then
                    ' Selecting the first entry raises SelectedIndexChanged, which sets the
                    ' tooltip and enables OK.
                    .SelectedIndex() = 0
                End If
            End With
		End Sub

		Private Sub handlesDatabaseLstChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DatabaseLst.SelectedIndexChanged
            Dim oDBInfo As SQLDatabases.SQLDBInfo
            With DatabaseLst
                If .SelectedIndex >= 0 Then
                    moToolTip.SetToolTip(DatabaseLst, CType(moDBList.Item(.SelectedIndex), SQLDatabases.SQLDBInfo).FullPath)
                End If

                enableControls()
            End With
		End Sub

		Private Sub SQLDatabaseSelectForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' Puts the server name into the "%1" placeholder of the description text.
            Description = Replace(Description, "%1", moConnection.DataSource)
            enableControls()
		End Sub

		Private Sub SQLDatabaseSelectForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
			' Static keeps the flag across calls, so the database query runs only on the first
			' activation, not each time the dialog regains focus.
			Static bFirstTime As Boolean = True

            If bFirstTime Then
                bFirstTime = False
                ' Repaints the form before the query blocks the UI thread.
                Refresh()
                loadDatabases()
                enableControls()
            End If
		End Sub

		Private Sub SQLDatabaseSelectForm_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
            ' Only the reference is dropped; this form does not close the connection.
            moConnection = Nothing
            moToolTip.Dispose()
		End Sub

	End Class
End Namespace
