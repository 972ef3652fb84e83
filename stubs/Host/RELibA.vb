' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.RELibA: named locks (kept in
' NAMED_LOCKS, so they hold across sessions and processes), the field formatter, the string
' localizer and the paths service (see HostStandIn.vb).
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostStandIn

Namespace Eltelix.PIA.RE7.RELibA

    ''' <summary>Named locks: any number of shared holders, or one exclusive holder.</summary>
    Public Class CLockManager
        Private _sc As IBBSessionContext

        Public Sub Init(sc As IBBSessionContext)
            _sc = sc
            For Each r As DataRow In Host.Db.Query("SELECT DISTINCT CONNECTION_ID FROM NAMED_LOCKS").Rows
                If Not ProcessRuns(CInt(r(0)) \ 1000) Then Host.Db.Execute("DELETE FROM NAMED_LOCKS WHERE CONNECTION_ID = @p0", r(0))
            Next
        End Sub

        ''' <summary>Locks of a session whose process has ended are freed (connection = process * 1000 + n).</summary>
        Private Shared Function ProcessRuns(id As Integer) As Boolean
            Try
                Return Not Process.GetProcessById(id).HasExited
            Catch ex As ArgumentException
                Return False
            End Try
        End Function

        Public Sub CloseDown()
            _sc = Nothing
        End Sub

        ''' <summary>This session's connection (each session has its own).</summary>
        Public Function ThisConnectionID() As Integer
            Return CType(_sc, SessionContext).ConnectionID
        End Function

        ''' <summary>Takes the lock unless another connection holds it exclusively, or holds it at
        ''' all when exclusive is asked for. handle receives the lock's handle.</summary>
        Public Function CreateNamedLock(name As String, exclusive As Boolean, ByRef handle As Integer, description As String) As Boolean
            Dim others = CInt(Host.Db.Scalar("SELECT COUNT(*) FROM NAMED_LOCKS WHERE NAME = @p0 AND CONNECTION_ID <> @p1" & If(exclusive, "", " AND EXCLUSIVE <> 0"), name, ThisConnectionID()))
            If others > 0 Then Return False
            handle = CInt(Host.Db.Scalar("SELECT COALESCE(MAX(HANDLE), 0) + 1 FROM NAMED_LOCKS"))
            Host.Db.Execute("INSERT INTO NAMED_LOCKS (HANDLE, NAME, EXCLUSIVE, CONNECTION_ID, USER_ID, USER_NAME, COMPUTER, DESCRIPTION, DATE_CREATED) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                            handle, name, If(exclusive, -1, 0), ThisConnectionID(), _sc.CurrentUserID,
                            Host.Db.Scalar("SELECT NAME FROM USERS WHERE ID = @p0", _sc.CurrentUserID), Environment.MachineName, description, Now)
            Return True
        End Function

        Public Sub FreeNamedLock(handle As Integer)
            Host.Db.Execute("DELETE FROM NAMED_LOCKS WHERE HANDLE = @p0", handle)
        End Sub

        Public Function NumLocksForNamedLock(name As String) As Integer
            Return CInt(Host.Db.Scalar("SELECT COUNT(*) FROM NAMED_LOCKS WHERE NAME = @p0", name))
        End Function

        Public Function IsLockedExlcusive(name As String) As Boolean
            Return CInt(Host.Db.Scalar("SELECT COUNT(*) FROM NAMED_LOCKS WHERE NAME = @p0 AND EXCLUSIVE <> 0", name)) > 0
        End Function

        ''' <summary>Who holds the lock: the index-th holder (0 is the first).</summary>
        Public Sub GetNextNamedLockInfo(name As String, index As Integer, ByRef computer As String, ByRef userName As String,
                                        Optional ByRef connectionId As Object = Nothing, Optional ByRef userId As Object = Nothing,
                                        Optional ByRef handle As Object = Nothing, Optional ByRef exclusive As Object = Nothing, Optional ByRef created As Object = Nothing)
            Dim t = Host.Db.Query("SELECT COMPUTER, USER_NAME, CONNECTION_ID, USER_ID, HANDLE, EXCLUSIVE, DATE_CREATED FROM NAMED_LOCKS WHERE NAME = @p0 ORDER BY HANDLE", name)
            If index >= t.Rows.Count Then Return
            Dim r = t.Rows(index)
            computer = CStr(r(0)) : userName = CStr(r(1)) : connectionId = r(2) : userId = r(3) : handle = r(4) : exclusive = r(5) : created = r(6)
        End Sub
    End Class

    Public Class CLockManagerClass
        Inherits CLockManager
    End Class

    ''' <summary>Formats and checks field values: dates in the user's short date form, phone
    ''' numbers in the phone format last set (a mask of # from STATICENTRIES table 7).</summary>
    Public Class CFieldFormater
        Implements IBBFieldFormatter

        Public Property PhoneFormat As EST_PhoneFormat

        Public Sub Init(sc As IBBSessionContext)
        End Sub

        Public Sub CloseDown()
        End Sub

        Public Function FormatField(format As Integer, value As Object, Optional flag As Boolean = False) As String Implements IBBFieldFormatter.FormatField
            Dim s = CStr(If(value, ""))
            Select Case CType(format, EFormatDescriptors)
                Case EFormatDescriptors.eft_SHORTDATE
                    Dim d As Date
                    If Date.TryParse(s, d) Then Return d.ToShortDateString()
                Case EFormatDescriptors.formatPhoneNumber
                    Dim mask = New Eltelix.PIA.RE7.RELibB.CCodeTablesServer().StaticTableTranslation(PhoneFormats, PhoneFormat)
                    Dim digits = New String(s.Where(Function(c) Char.IsDigit(c)).ToArray())
                    If mask.Count(Function(c) c = "#"c) = digits.Length AndAlso digits.Length > 0 Then
                        Dim sb As New Text.StringBuilder, i = 0
                        For Each c In mask
                            If c = "#"c Then sb.Append(digits(i)) : i += 1 Else sb.Append(c)
                        Next
                        Return sb.ToString()
                    End If
            End Select
            Return s
        End Function

        ''' <summary>Whether the value is valid for the format (a date, or a partial date such as
        ''' 05/1960 or 1960, for a date field).</summary>
        Public Function ValidateField(value As Object, format As Integer, Optional a As Boolean = False, Optional b As Boolean = False, Optional c As Boolean = False, Optional d As String = "", Optional e As String = "") As Boolean
            Dim s = CStr(If(value, "")).Trim()
            If format = EFormatDescriptors.eft_SHORTDATE Then
                Dim dt As Date
                Return Date.TryParse(s, dt) OrElse Text.RegularExpressions.Regex.IsMatch(s, "^((0?[1-9]|1[0-2])/)?\d{4}$")
            End If
            Return True
        End Function

        Friend Const PhoneFormats As Integer = 7
    End Class

    Public Class CFieldFormaterClass
        Inherits CFieldFormater
    End Class

    ''' <summary>Replaces the host's terms in a text with the installation's own
    ''' (STRING_LOCALIZATION: TERM, REPLACEMENT); a text with none of them comes back as it is.</summary>
    Public Class CStringLocalizer
        Public Function BBString(text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            For Each r As DataRow In Host.Db.Query("SELECT TERM, REPLACEMENT FROM STRING_LOCALIZATION").Rows
                text = System.Text.RegularExpressions.Regex.Replace(text, "\b" & System.Text.RegularExpressions.Regex.Escape(CStr(r(0))) & "\b", CStr(r(1)), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Next
            Return text
        End Function
    End Class

    Public Class CStringLocalizerClass
        Inherits CStringLocalizer
    End Class

    ''' <summary>Where the host's components are: here they are all classes of this assembly, each
    ''' with the ProgID "RE7." and its class name.</summary>
    Public Class CPaths
        Public Property RegRoot As String

        Public Function GetProgIDForDLL(dll As bbOLEDlls, className As String) As String
            Return "RE7." & className
        End Function
    End Class

    Public Class CPathsClass
        Inherits CPaths
    End Class

    Public Enum bbOLEDlls
        bbOLEDLLrelib = 1
        bbBusRules = 2
        bbUIs_ss = 3
        bboRecFinder = 4
        bbODSearchScreen = 5
    End Enum
End Namespace
