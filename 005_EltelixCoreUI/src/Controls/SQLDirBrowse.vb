Namespace Controls
''' <summary>
''' Control that shows a database server's drives as root PathNodes and reselects a remembered path
''' after each reload. It raises PathSelected with the drive and the normalized server path whenever
''' a node is selected.
''' </summary>
Public Class SQLDirBrowse

    'This call is required by the Windows Form Designer.
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.tvBrowse.ImageList = DrawingResources.ResourceImages.BBImageList
    End Sub

    ''' <summary>
    ''' Raised from AfterSelect, including selections made by code during loadPaths.
    ''' </summary>
    Public Event PathSelected As SQLDirBrowseDelegate

    ''' <summary>
    ''' Which kind of media loadPaths lists; fixed disks unless changed.
    ''' </summary>
    Private _Media As SQLDMO.SQLDMO_MEDIA_TYPE = SQLDMO.SQLDMO_MEDIA_TYPE.SQLDMOMedia_FixedDisk
    ''' <summary>
    ''' Copied to each drive node in loadPaths, so changes to this and FileFilter take effect on the
    ''' next RefreshList.
    ''' </summary>
    Private _IncludeFiles As Boolean
    Private _FileFilter As String
    ''' <summary>
    ''' Remembered selection: updated on every AfterSelect and used by findPath to reselect after a
    ''' reload.
    ''' </summary>
    Private _Path As String

    ''' <summary>
    ''' When this is Nothing, moConn is used for all server calls, here and in every PathNode.
    ''' </summary>
    Private moSvr As SQLDMO.SQLServer
    Private moConn As SqlClient.SqlConnection

    Public Property Media() As SQLDMO.SQLDMO_MEDIA_TYPE
        Get
            Return _Media
        End Get
        Set(ByVal Value As SQLDMO.SQLDMO_MEDIA_TYPE)
            _Media = Value
        End Set
    End Property

    Public Property IncludeFiles() As Boolean
        Get
            Return _IncludeFiles
        End Get
        Set(ByVal Value As Boolean)
            _IncludeFiles = Value
        End Set
    End Property

    Public Property FileFilter() As String
        Get
            Return _FileFilter
        End Get
        Set(ByVal Value As String)
            _FileFilter = Value
        End Set
    End Property

    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal Value As String)
            _Path = Value
        End Set
    End Property

    Public Property SQLServer() As SQLDMO.SQLServer
        Get
            Return moSvr
        End Get
        Set(ByVal Value As SQLDMO.SQLServer)
            moSvr = Value
        End Set
    End Property

    Public Property SQLConnection() As SqlClient.SqlConnection
        Get
            Return moConn
        End Get
        Set(ByVal Value As SqlClient.SqlConnection)
            moConn = Value
        End Set
    End Property

#Region " Public Methods "
    ''' <summary>
    ''' Captures the current selection before loadPaths clears the nodes, so the same folder is
    ''' selected again afterwards.
    ''' </summary>
    Public Sub RefreshList()
        If Me.tvBrowse.SelectedNode Is Nothing = False Then
            _Path = ServerPath(Me.tvBrowse.SelectedNode.FullPath)
        End If
        loadPaths()
    End Sub
#End Region

#Region " Private Methods "
    Private Sub loadPaths()
        Me.tvBrowse.SuspendLayout()
        ' Turning Sorted off keeps the drives in the order the server returns them.
        Me.tvBrowse.Sorted = False

        Me.tvBrowse.Nodes.Clear()

        Dim oCmd As SqlClient.SqlCommand
        Dim oRdr As SqlClient.SqlDataReader
        Try
            If moSvr Is Nothing Then
                oCmd = moConn.CreateCommand()
                ' Converting the enum to String gives its numeric value, which is appended as the
                ' procedure argument.
                oCmd.CommandText = "master..xp_availablemedia " & CType(_Media, String)
                oRdr = oCmd.ExecuteReader()
                While oRdr.Read()
                    ' The first column holds the drive root, e.g. "C:\", which later becomes the
                    ' start of every FullPath.
                    Dim oNode As New PathNode(moConn, oRdr.GetString(0), "DRIVE")
                    oNode.IncludeFiles = _IncludeFiles
                    oNode.FileFilter = _FileFilter
                    Me.tvBrowse.Nodes.Add(oNode)
                End While

            Else
                Dim moDrives As SQLDMO.QueryResults = moSvr.EnumAvailableMedia(_Media)
                If Not moDrives Is Nothing Then
                    Dim i As Long
                    For i = 1 To moDrives.Rows
                        Dim oNode As New PathNode(moSvr, moDrives.GetColumnString(i, 1), "DRIVE")
                        oNode.IncludeFiles = _IncludeFiles
                        oNode.FileFilter = _FileFilter
                        Me.tvBrowse.Nodes.Add(oNode)
                    Next i
                End If
            End If
        Catch ex As Exception
        Finally
            If oRdr Is Nothing = False Then
                oRdr.Close()
                oRdr = Nothing
            End If
            If oCmd Is Nothing = False Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            ' Done in Finally so that a selection is made even after a failed listing. Setting
            ' SelectedNode fires AfterSelect, which updates _Path and raises PathSelected.
            If Len(_Path) > 0 Then
                Me.tvBrowse.SelectedNode = findPath()
            End If
            ' Falls back to the first visible node when the remembered path is not found.
            If Me.tvBrowse.SelectedNode Is Nothing = True AndAlso Me.tvBrowse.TopNode Is Nothing = False Then
                Me.tvBrowse.SelectedNode = Me.tvBrowse.TopNode
            End If
            Me.tvBrowse.ResumeLayout()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' If nothing is selected, the event still fires with Drive and Path left as Nothing.
    ''' </summary>
    Private Sub tvBrowse_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvBrowse.AfterSelect
        Dim oArgs As New SQLDirBrowseEventArgs
        If Not Me.tvBrowse.SelectedNode Is Nothing Then
            ' Worked example: FullPath "C:\\Backup\Daily" gives Drive "C:\" and, after ServerPath,
            ' Path "C:\Backup\Daily".
            oArgs.Drive = Microsoft.VisualBasic.Left(Me.tvBrowse.SelectedNode.FullPath, 3)
            _Path = ServerPath(Me.tvBrowse.SelectedNode.FullPath)
            oArgs.Path = _Path
        End If
        RaiseEvent PathSelected(Me, oArgs)
    End Sub

    Private Sub tvBrowse_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvBrowse.BeforeExpand
        If TypeOf e.Node Is PathNode Then
            Dim oNode As PathNode = CType(e.Node, PathNode)
            ' Children are loaded only on the first expand; findPath reloads them on its own.
            If oNode.ChildrenLoaded = False Then
                oNode.LoadChildren()
            End If
        End If
    End Sub

#Region "findPath()"
    'Find node for desired path
    'Returns nothing if there's no
    'match
    Private Function findPath() As TreeNode
        ' Starts at the drive node, then splits _Path on backslashes and walks one segment per
        ' level. For "C:\Backup\Daily" it searches "Backup" under "C:\", then "Daily", and stops
        ' when a node's ServerPath equals ServerPath(_Path). A missing segment makes each later
        ' step return Nothing, so the search returns Nothing.
        Try
            Dim oNode As TreeNode = findDrive()    'Start with the drive node
            If Not oNode Is Nothing Then
                'Get full path from this node
                Dim s As String = ServerPath(oNode.FullPath)

                If StrComp(s, ServerPath(_Path), CompareMethod.Text) = 0 Then
                    Return oNode
                Else
                    'Otherwise parse out rest of path
                    Dim i As Integer
                    ' Trimming the trailing backslash stops Split from producing an empty last
                    ' segment: "C:\Backup\" gives {"C:", "Backup"}. The trimmed value is stored
                    ' back into _Path.
                    If _Path.EndsWith("\") Then
                        _Path = _Path.TrimEnd(New Char() {"\"c})
                    End If
                    Dim asDirs() As String = _Path.Split(New Char() {"\"c})
                    If UBound(asDirs) > 0 Then
                        Dim oChild As TreeNode = oNode
                        For i = 1 To UBound(asDirs)
                            oChild = findPath(CType(oChild, PathNode), asDirs(i))
                            If Not oChild Is Nothing AndAlso StrComp(ServerPath(oChild.FullPath), ServerPath(_Path), CompareMethod.Text) = 0 Then
                                Return oChild
                            End If
                        Next i
                    End If
                End If
            End If
        Catch
        End Try
    End Function
#End Region
#Region "ServerPath(Path)"
    'The server's path as GetFullPath gives it on Windows ("C:\\Backup" -> "C:\Backup"), and its drive
    'is its first three characters ("C:\"); under Mono GetFullPath and GetPathRoot take a Windows
    'path for a relative local one
    Private Shared Function ServerPath(ByVal sPath As String) As String
        ' Collapses each run of backslashes into one, except a run at the start, so "C:\\\Backup"
        ' becomes "C:\Backup" while "\\server\share" keeps its leading pair.
        Return System.Text.RegularExpressions.Regex.Replace(sPath, "(?<!^)\\+", "\")
    End Function
#End Region
#Region "findDrive()"
    'Find drive from current path
    Private Function findDrive() As PathNode
        ' Uses the first three characters of _Path, compared without case, so "c:\backup" finds
        ' the root node "C:\". Returns Nothing when no root matches.
        Dim sDrive As String = Microsoft.VisualBasic.Left(_Path, 3)
        For Each oChild As PathNode In Me.tvBrowse.Nodes
            If StrComp(oChild.Text, sDrive, CompareMethod.Text) = 0 Then
                Return oChild
            End If
        Next
    End Function
#End Region
#Region "findPath(oParentNode, SearchDir)"
    Private Function findPath(ByVal oParentNode As PathNode, ByVal SearchDir As String) As TreeNode
        Try
            ' Reloads the parent's children from the server on each call, so every path segment
            ' costs a server round trip and reflects current contents.
            oParentNode.LoadChildren()
            For Each Node As TreeNode In oParentNode.Nodes
                If StrComp(Node.Text, SearchDir, CompareMethod.Text) = 0 Then
                    Return Node
                End If
            Next
        Catch
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Carries the selected node's drive root and normalized server path; both stay Nothing when no
    ''' node is selected.
    ''' </summary>
    Public Class SQLDirBrowseEventArgs
        Inherits System.EventArgs

        Private _Drive As String
        Private _Path As String

        Public Property Drive() As String
            Get
                Return _Drive
            End Get
            Set(ByVal Value As String)
                _Drive = Value
            End Set
        End Property

        Public Property Path() As String
            Get
                Return _Path
            End Get
            Set(ByVal Value As String)
                _Path = Value
            End Set
        End Property
    End Class

    Public Delegate Sub SQLDirBrowseDelegate(ByVal sender As Object, ByVal e As SQLDirBrowseEventArgs)

End Class
End Namespace
