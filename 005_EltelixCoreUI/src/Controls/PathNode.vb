Namespace Controls
''' <summary>
''' Tree node for one folder on the database server, whose subfolders and files are read from the
''' server when LoadChildren runs. It uses either a SQL-DMO server object or an ADO.NET connection.
''' </summary>
Friend Class PathNode
    Inherits TVNode

    ''' <summary>
    ''' Each constructor stores only one back end, mSvr or moConn; every query below uses ADO.NET
    ''' whenever mSvr is Nothing. Without an image key, the node gets "DRIVE".
    ''' </summary>
    Public Sub New(ByVal Svr As SQLDMO.SQLServer, ByVal PathName As String)
        MyBase.New(PathName, "DRIVE", True)
        mSvr = Svr
    End Sub
    Public Sub New(ByVal Svr As SQLDMO.SQLServer, ByVal PathName As String, ByVal ImageKey As String)
        MyBase.New(PathName, ImageKey, True)
        mSvr = Svr
    End Sub
    Public Sub New(ByVal SQLConn As SqlClient.SqlConnection, ByVal PathName As String)
        MyBase.New(PathName, "DRIVE", True)
        moConn = SQLConn
    End Sub
    Public Sub New(ByVal SQLConn As SqlClient.SqlConnection, ByVal PathName As String, ByVal ImageKey As String)
        MyBase.New(PathName, ImageKey, True)
        moConn = SQLConn
    End Sub

    ''' <summary>
    ''' Set only by the SQL-DMO constructors; when it is Nothing, moConn must hold an open
    ''' connection for LoadChildren to find anything.
    ''' </summary>
    Private mSvr As SQLDMO.SQLServer
    Private moConn As SqlClient.SqlConnection
    Private _IncludeFiles As Boolean
    Private _FileFilter As String
    ''' <summary>
    ''' Patterns split from FileFilter, e.g. "*.bak;*.trn" gives {"*.bak", "*.trn"}. Stays Nothing
    ''' until a non-empty filter is assigned.
    ''' </summary>
    Private _FileFilters() As String

#Region "Public properties"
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
            ' Only a non-empty value is split; assigning an empty filter leaves _FileFilters as it
            ' was, and validFile reads only that array.
            If Len(Value) > 0 Then
                _FileFilters = Value.Split(New Char() {";"c})
            End If
        End Set
    End Property
#End Region



#Region "LoadChildren - Implementation of abstract class TVNode"
    Public Overrides Sub LoadChildren()
        If IsParent = True Then
            Cursor.Current = Cursors.WaitCursor

            'Retrieve a list of folders in this path
            'loop through the list
            Try
                ' Clearing first means a repeated call rebuilds the list rather than appending to
                ' it; SQLDirBrowse.findPath calls this on every step of its search.
                ClearChildren()

                Dim oChild As PathNode
                Dim oPaths As SortedList = GetSortedPaths()
                Dim oPath As DictionaryEntry
                ' GetSortedPaths returns the subfolders ordered by name. Each child keeps its
                ' parent's back end and inherits IncludeFiles and FileFilter, so settings made on
                ' the drive nodes reach every depth.
                For Each oPath In oPaths
                    If mSvr Is Nothing Then
                        oChild = New PathNode(moConn, CStr(oPath.Value))
                    Else
                        oChild = New PathNode(mSvr, CStr(oPath.Value))
                    End If
                    With oChild
                        .IncludeFiles = _IncludeFiles
                        ' Assigning FileFilter re-splits the pattern string for the child, giving
                        ' it its own _FileFilters array.
                        .FileFilter = _FileFilter
                        .ImageIndex = DrawingResources.ResourceImages.GetImageListIndex("CLOSED FOLDER")
                        .SelectedImageIndex = DrawingResources.ResourceImages.GetImageListIndex("OPEN FOLDER")
                        Nodes.Add(oChild)
                    End With
                Next

                ' Files are added after all folders, in the order the server's dir command printed
                ' them.
                If _IncludeFiles = True Then
                    ' TreeNode.FullPath joins node texts with a backslash, so drive "C:\" and
                    ' folder "Backup" give "C:\\Backup"; the server accepts the doubled separator.
                    Dim FileList As ArrayList = EnumFiles(FullPath)
                    If Not FileList Is Nothing Then
                        Dim i As Long
                        For i = 0 To FileList.Count - 1
                            ' The list may hold bare names or paths; GetFileName keeps only the
                            ' name part for the node text.
                            Dim FileNode As New FileNode(FullPath, System.IO.Path.GetFileName(CStr(FileList(i))))
                            Nodes.Add(FileNode)
                        Next i
                    End If
                End If

            Catch ex As Exception
            End Try
        End If
    End Sub
#End Region
#Region "EnumFiles(Path)"
    ''' <summary>
    ''' Lists the files in Path by having the server run a dir command through xp_cmdshell and
    ''' storing each output line as a row of a work table. The list keeps whatever was read before a
    ''' failure, and every line passes through validFile.
    ''' </summary>
    Private Function EnumFiles(ByVal Path As String) As ArrayList
        Dim FileList As New ArrayList
        ' A plain table in the connection's current database; it is dropped and recreated on every
        ' call.
        Dim tempTable As String = "tmp_dir"
        If mSvr Is Nothing Then
            'ADO.NET method for retrieving directory
            Dim oCmd As SqlClient.SqlCommand
            Dim oRdr As SqlClient.SqlDataReader
            Dim oParam As SqlClient.SqlParameter
            Try
                oCmd = moConn.CreateCommand()
                With oCmd
                    ' Dropping first removes rows left behind by an earlier call that failed
                    ' before its final drop.
                    .CommandText = "if object_id('" & tempTable & "') is not null drop table " & tempTable & "; create table " & tempTable & " (path varchar(255))"
                    .ExecuteNonQuery()
                    .CommandText = "insert " & tempTable & " exec master..xp_cmdshell @cmd"
                    oParam = .Parameters.Add("@cmd", SqlDbType.NVarChar, 4000)
                    ' pushd enters the quoted folder, so spaces in names are allowed. Then dir
                    ' /a-d /b /on prints bare names of files only, sorted by name, one row per
                    ' line.
                    oParam.Value = "pushd """ & Path & """ & dir /a-d /b /on"
                    .ExecuteNonQuery()
                    ' The parameter is cleared before the command object is reused for the select.
                    .Parameters.Clear()
                    .CommandText = "select * from " & tempTable
                    oRdr = .ExecuteReader()
                    Dim f As String
                    While oRdr.Read()
                        ' xp_cmdshell output contains NULL rows (blank lines and the end of
                        ' output), which are skipped.
                        If oRdr.IsDBNull(0) = False Then
                            f = oRdr.GetString(0)
                            If validFile(f) Then
                                FileList.Add(f)
                            End If
                        End If
                    End While
                    ' The reader is closed before the drop because a connection cannot run another
                    ' command while a reader is open on it.
                    oRdr.Close()
                    oRdr = Nothing
                    .CommandText = "drop table " & tempTable
                    .ExecuteNonQuery()
                End With
            Catch ex As Exception
            Finally
                ' Reached only when an exception left the reader open; the normal path already set
                ' oRdr to Nothing.
                If oRdr Is Nothing = False Then
                    oRdr.Close()
                    oRdr = Nothing
                End If
                If oCmd Is Nothing = False Then
                    oCmd.Dispose()
                    oCmd = Nothing
                End If
            End Try
        Else
            'Old SQLDMO method for retrieving directory
            With mSvr
                Try
                    .ExecuteImmediate("if object_id('" & tempTable & "') is not null drop table " & tempTable & "; create table " & tempTable & " (path varchar(255))")
                    ' Here the path sits inside an N'...' literal, so single quotes are doubled,
                    ' e.g. O'Brien becomes O''Brien.
                    .ExecuteImmediate("insert " & tempTable & " exec master..xp_cmdshell N'pushd """ & Replace(Path, "'", "''") & """ & dir /a-d /b /on'")

                    Dim oQR As SQLDMO.QueryResults = .ExecuteWithResults("select * from " & tempTable)
                    Dim f As String
                    Dim i As Long
                    ' SQL-DMO QueryResults rows and columns are numbered from 1.
                    For i = 1 To oQR.Rows
                        f = oQR.GetColumnString(i, 1)
                        If validFile(f) = True Then
                            FileList.Add(f)
                        End If

                    Next

                    .ExecuteImmediate("drop table " & tempTable)
                Catch
                End Try
            End With
        End If


        Return FileList
    End Function
#End Region
#Region "validFile(FileName)"
    ''' <summary>
    ''' Compares only extensions, ignoring case. The filter "*.bak" matches "db1.BAK". A pattern
    ''' without an extension, such as "*", matches only names without one, such as "readme". If
    ''' nothing matches, the function ends with Boolean's default, False.
    ''' </summary>
    Private Function validFile(ByVal FileName As String) As Boolean
        If Len(FileName) = 0 Then
            Return False
        End If
        If _FileFilters IsNot Nothing AndAlso _FileFilters.Length > 0 Then
            'ok, if FileFilters has values then loop these and shortcircuit to True
            'as soon as we find a match
            Dim s As String
            For Each s In _FileFilters
                If StrComp(System.IO.Path.GetExtension(s), System.IO.Path.GetExtension(FileName), CompareMethod.Text) = 0 Then
                    Return True
                End If
            Next
        Else
            'if no FileFilter found then all files are valid
            Return True
        End If
    End Function
#End Region

#Region "GetSortedPaths"
    ''' <summary>
    ''' Returns this node's subfolder names as both key and value. SortedList.Add throws on a
    ''' repeated key, and any error shows a message box and returns the entries gathered so far.
    ''' </summary>
    Private Function GetSortedPaths() As SortedList
        Dim oSortedPaths As New SortedList
        Dim oCmd As SqlClient.SqlCommand
        Dim oRdr As SqlClient.SqlDataReader
        Try
            If mSvr Is Nothing Then
                'use ADO.NET method
                oCmd = moConn.CreateCommand()
                ' xp_subdirs returns one row per immediate subfolder, with its name in the first
                ' column.
                oCmd.CommandText = "exec master..xp_subdirs @Path"
                oCmd.Parameters.Add("@Path", SqlDbType.NVarChar, 255).Value = Me.FullPath
                oRdr = oCmd.ExecuteReader()
                While oRdr.Read()
                    oSortedPaths.Add(oRdr.GetString(0), oRdr.GetString(0))
                End While
            Else
                Dim moDirs As SQLDMO.QueryResults = mSvr.EnumDirectories(Me.FullPath)
                If Not moDirs Is Nothing Then
                    Dim i As Long
                    For i = 1 To moDirs.Rows
                        oSortedPaths.Add(moDirs.GetColumnString(i, 1), moDirs.GetColumnString(i, 1))
                    Next i
                    moDirs = Nothing
                End If
            End If
        Catch ex As Exception
            ' Unlike the file and drive listings, folder errors are reported to the user.
            MessageBox.Show(ex.Message)
        Finally
            If oRdr Is Nothing = False Then
                oRdr.Close()
                oRdr = Nothing
            End If
            If oCmd Is Nothing = False Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
        End Try

        Return oSortedPaths
    End Function

#End Region

End Class
End Namespace
