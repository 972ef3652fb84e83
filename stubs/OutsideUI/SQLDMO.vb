' Stand-in for SQL-DMO (SQLDMO, the COM library of SQL Server's management objects).
' It holds its own servers in Application.Servers - each with its server group, logins,
' databases and folders - and answers the pickers' calls from them: the server lists, a
' login check on Connect, the database list and the folder tree. It runs no SQL.
Imports System.Runtime.InteropServices

Namespace SQLDMO
    Public Enum SQLDMO_MEDIA_TYPE
        SQLDMOMedia_Floppy = 1
        SQLDMOMedia_FixedDisk = 2
        SQLDMOMedia_Tape = 4
        SQLDMOMedia_CDROM = 8
        SQLDMOMedia_All = 15
    End Enum

    Public Enum SQLDMO_FREQSUB_TYPE
        SQLDMOFreqSub_Unknown = 0
        SQLDMOFreqSub_Once = 1
        SQLDMOFreqSub_Minute = 4
        SQLDMOFreqSub_Hour = 8
    End Enum

    ''' <summary>A DMO collection: Item counts from 1.</summary>
    Public Class DMOList(Of T)
        Implements IEnumerable
        Private ReadOnly mItems As New List(Of T)
        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property
        ''' <summary>
        ''' Only a 1-based number is taken here, whereas SQL-DMO collections also accept an item's
        ''' name as the index.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As T
            Get
                Return mItems(Index - 1)
            End Get
        End Property
        Public Sub Add(ByVal Value As T)
            mItems.Add(Value)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function
    End Class

    Public Class NameList
        Inherits DMOList(Of String)
    End Class

    ''' <summary>One-column results (drives, folders).</summary>
    Public Class QueryResults
        Private ReadOnly mRows As List(Of String)
        Public Sub New(ByVal Rows As List(Of String))
            mRows = Rows
        End Sub
        Public ReadOnly Property Rows As Integer
            Get
                Return mRows.Count
            End Get
        End Property
        ''' <summary>
        ''' Column is ignored because each row holds a single string, whereas SQL-DMO's QueryResults
        ''' returns the cell of the column asked for.
        ''' </summary>
        Public Function GetColumnString(ByVal Row As Integer, ByVal Column As Integer) As String
            Return mRows(Row - 1)
        End Function
    End Class

    Public Class RegisteredServer
        Public Property Name As String
    End Class

    Public Class ServerGroup
        Public Property Name As String
        Public ReadOnly Property RegisteredServers As New DMOList(Of RegisteredServer)
    End Class

    Public Class Application
        ''' <summary>The servers this stand-in holds.</summary>
        Public Shared ReadOnly Property Servers As New List(Of SQLServer)

        Public Function ListAvailableSQLServers() As NameList
            Dim l As New NameList
            For Each s In Servers
                l.Add(s.Name)
            Next
            Return l
        End Function

        ''' <summary>The servers that have a group, by group.</summary>
        Public ReadOnly Property ServerGroups As DMOList(Of ServerGroup)
            Get
                Dim groups As New DMOList(Of ServerGroup)
                For Each grp In Servers.Where(Function(s) Len(s.Group) > 0).GroupBy(Function(s) s.Group)
                    Dim g As New ServerGroup With {.Name = grp.Key}
                    For Each s In grp
                        g.RegisteredServers.Add(New RegisteredServer With {.Name = s.Name})
                    Next
                    groups.Add(g)
                Next
                Return groups
            End Get
        End Property
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class DBFile
        Public Property Name As String
        Public Property PhysicalName As String
    End Class

    Public Class FileGroup
        Public ReadOnly Property DBFiles As New DMOList(Of DBFile)
    End Class

    Public Class DBOption
        Public Property Offline As Boolean
    End Class

    Public Class Database
        Public Property Name As String
        Public Property ID As Integer
        Public Property SystemObject As Boolean
        Public ReadOnly Property DBOption As New DBOption
        Public ReadOnly Property FileGroups As New DMOList(Of FileGroup)
    End Class

    Public Interface _SQLServer
        ReadOnly Property Name As String
    End Interface

    ''' <summary>
    ''' A server held in Application.Servers (Name, Group, Logins, Databases, Folders), or a
    ''' connection (SQLServerClass) that takes them from the held server on Connect.
    ''' </summary>
    Public Class SQLServer
        Implements _SQLServer
        Private mName As String
        Private mConnected As Boolean

        Public Property Name As String Implements _SQLServer.Name
            Get
                Return mName
            End Get
            Set(ByVal Value As String)
                mName = Value
            End Set
        End Property
        Public Property Group As String = ""
        Public Property LoginSecure As Boolean
        Public Property Logins As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Property Databases As New DMOList(Of Database)
        ''' <summary>Full folder paths such as C:\Backup\Daily.</summary>
        Public Property Folders As New List(Of String)

        Public ReadOnly Property ConnectionID As Integer
            Get
                If Not mConnected Then Throw New COMException("[SQL-DMO]This object is not connected to a server.")
                ' Every connected object gives 1 in this stub, whereas SQL-DMO gives the
                ' connection's own ID from the server.
                Return 1
            End Get
        End Property

        ''' <summary>Windows login (LoginSecure) is let in; a SQL login must match the held server's.</summary>
        Public Sub Connect(ByVal ServerName As String, Optional ByVal Login As String = "", Optional ByVal Password As String = "")
            Dim held = Application.Servers.Find(Function(s) String.Equals(s.Name, ServerName, StringComparison.OrdinalIgnoreCase))
            If held Is Nothing Then Throw New COMException("[SQL-DMO]Server '" & ServerName & "' does not exist.", -2147203052)
            Dim pwd As String = Nothing
            If Not LoginSecure AndAlso Not (held.Logins.TryGetValue(Login, pwd) AndAlso pwd = Password) Then
                Throw New COMException("[SQL-DMO]Login failed for user '" & Login & "'.", -2147203048)
            End If
            Name = held.Name : Group = held.Group : Logins = held.Logins : Databases = held.Databases : Folders = held.Folders
            mConnected = True
        End Sub

        Public Sub DisConnect()
            mConnected = False
        End Sub

        Public Sub Close()
            mConnected = False
        End Sub

        ''' <summary>The held servers are always running.</summary>
        Public Sub Start(ByVal StartMode As Boolean, Optional ByVal Server As String = "")
        End Sub

        ''' <summary>The drive roots of the folders (fixed disks only).</summary>
        Public Function EnumAvailableMedia(Optional ByVal Media As SQLDMO_MEDIA_TYPE = SQLDMO_MEDIA_TYPE.SQLDMOMedia_All) As QueryResults
            Dim roots As New List(Of String)
            If (Media And SQLDMO_MEDIA_TYPE.SQLDMOMedia_FixedDisk) <> 0 Then
                roots.AddRange(Folders.Select(Function(f) f.Split("\"c)(0) & "\").Distinct(StringComparer.OrdinalIgnoreCase))
            End If
            Return New QueryResults(roots)
        End Function

        ''' <summary>The names of the folders directly under Path.</summary>
        Public Function EnumDirectories(ByVal Path As String) As QueryResults
            Dim parent As String = System.Text.RegularExpressions.Regex.Replace(Path, "\\+", "\").TrimEnd("\"c) & "\"
            Return New QueryResults(Folders.Where(Function(f) f.StartsWith(parent, StringComparison.OrdinalIgnoreCase) AndAlso f.Length > parent.Length) _
                .Select(Function(f) f.Substring(parent.Length).Split("\"c)(0)).Distinct(StringComparer.OrdinalIgnoreCase).ToList())
        End Function

        ''' <summary>
        ''' ExecuteImmediate and ExecuteWithResults both throw in this stub, whereas SQL-DMO sends
        ''' the batch to the connected server and returns its results.
        ''' </summary>
        Public Sub ExecuteImmediate(ByVal Command As String)
            Throw New NotSupportedException("The SQL-DMO stand-in runs no SQL.")
        End Sub

        Public Function ExecuteWithResults(ByVal Command As String) As QueryResults
            Throw New NotSupportedException("The SQL-DMO stand-in runs no SQL.")
        End Function
    End Class

    Public Class SQLServerClass
        Inherits SQLServer
    End Class
End Namespace
