' Stand-in for the online service adapter's helpers (Eltelix.WebServices.Adapter.Common and
' Eltelix.WebServices.Adapter.RE.LO.Common): database value conversion, the string encryption of the
' options and transaction data (AES with a key derived from the given key text), code table entries (through
' the host's code table objects) and the online ID alias of a host record.
Imports System.Security.Cryptography
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.RELibB
Imports System.Text

Namespace Eltelix.WebServices.Adapter.Common

    ''' <summary>A Yes/No value of the host database (bit, number or text).</summary>
    Public Structure BBBoolean
        Public Value As Boolean
        Public Sub New(value As Object)
            Dim s = CStr(value).Trim()
            Me.Value = s.Equals("Yes", StringComparison.OrdinalIgnoreCase) OrElse s.Equals("True", StringComparison.OrdinalIgnoreCase) OrElse (IsNumeric(s) AndAlso CDbl(s) <> 0)
        End Sub
        Public Overrides Function ToString() As String
            Return If(Value, "true", "false")
        End Function
    End Structure

    ''' <summary>A host date, possibly partial (yyyyMMdd text with 00 for an unknown month or day, or a date).</summary>
    Public Structure BBDate
        Public Year, Month, Day As Integer
        Public Sub New(value As Object)
            If TypeOf value Is Date Then
                Dim d = CDate(value)
                Year = d.Year : Month = d.Month : Day = d.Day
                Return
            End If
            Dim s = Convert.ToString(value).Trim()
            If s.Length = 8 AndAlso IsNumeric(s) Then
                Year = CInt(s.Substring(0, 4)) : Month = CInt(s.Substring(4, 2)) : Day = CInt(s.Substring(6, 2))
            Else
                Dim d As Date
                If Date.TryParse(s, d) Then Year = d.Year : Month = d.Month : Day = d.Day
            End If
        End Sub
        Public ReadOnly Property IsPartial As Boolean
            Get
                Return Year = 0 OrElse Month = 0 OrElse Day = 0
            End Get
        End Property
        Public Overrides Function ToString() As String
            If Year = 0 Then Return ""
            Return If(IsPartial, $"{Year:0000}-{Month:00}", $"{Year:0000}-{Month:00}-{Day:00}")
        End Function
    End Structure

    Public NotInheritable Class Utility
        ''' <summary>A database value as T: DBNull/Nothing give T's default.</summary>
        Public Shared Function ConvertDatabaseValue(Of T)(value As Object) As T
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            Dim target = If(Nullable.GetUnderlyingType(GetType(T)), GetType(T))
            If target.IsEnum Then Return DirectCast([Enum].ToObject(target, CInt(value)), T)
            If target Is GetType(BBBoolean) Then Return DirectCast(CObj(New BBBoolean(value)), T)
            If target Is GetType(BBDate) Then Return DirectCast(CObj(New BBDate(value)), T)
            Return DirectCast(Convert.ChangeType(value, target), T)
        End Function
    End Class

End Namespace

Namespace Eltelix.WebServices.Adapter.RE.LO

    Public NotInheritable Class Common

        ''' <summary>Encrypts text with the key (AES-256, key from SHA-256 of the key text, random IV); Base64.</summary>
        Public Shared Function EncryptString(data As String, key As String) As String
            If String.IsNullOrEmpty(data) Then Return data
            Using aes = CreateAes(key)
                aes.GenerateIV()
                Dim plain = Encoding.UTF8.GetBytes(data)
                Dim cipher = aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length)
                Return Convert.ToBase64String(aes.IV.Concat(cipher).ToArray())
            End Using
        End Function

        Public Shared Function DecryptString(data As String, key As String) As String
            If String.IsNullOrEmpty(data) Then Return data
            Dim all = Convert.FromBase64String(data)
            Using aes = CreateAes(key)
                aes.IV = all.Take(16).ToArray()
                Dim plain = aes.CreateDecryptor().TransformFinalBlock(all, 16, all.Length - 16)
                Return Encoding.UTF8.GetString(plain)
            End Using
        End Function

        Private Shared Function CreateAes(key As String) As Aes
            Dim aes As Aes = Aes.Create()
            Using sha = SHA256.Create()
                aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(If(key, "")))
            End Using
            Return aes
        End Function

        ''' <summary>Records the online ID as an alias of the host record (LuminateAlias), replacing its old one.</summary>
        Public Shared Sub SetLuminateIDAlias(record As CRecord, luminateID As String)
            If record.RowID <= 0 Then Return
            HostDatabase.Database.Current.Execute("DELETE FROM dbo.LuminateAlias WHERE RecordID = @p0", record.RowID)
            If Not String.IsNullOrEmpty(luminateID) Then HostDatabase.Database.Current.Execute("INSERT INTO dbo.LuminateAlias (RecordID, LuminateID) VALUES (@p0, @p1)", record.RowID, luminateID)
        End Sub

        ''' <summary>A database value in the text form the online service takes.</summary>
        Public Shared Function FormatDatabaseValue(Of T)(value As Object) As String
            Dim v = Global.Eltelix.WebServices.Adapter.Common.Utility.ConvertDatabaseValue(Of T)(value)
            Return If(v Is Nothing, "", v.ToString())
        End Function

        ''' <summary>Whether the code table holds the entry (by its long or short description); its ID in tableEntryID.</summary>
        Public Shared Function IsTableEntry(sessionContext As IBBSessionContext, codeTableServer As CCodeTablesServer, codeNum As Integer, entry As String, useShortDescription As Boolean, Optional ByRef tableEntryID As Integer = 0) As Boolean
            tableEntryID = codeTableServer.GetTableEntryID(entry, codeNum, False)
            Return tableEntryID > 0
        End Function

        ''' <summary>Adds the entry to the code table when it is not there; returns its ID.</summary>
        Public Shared Function EnsureTableEntry(sessionContext As IBBSessionContext, codeTableServer As CCodeTablesServer, codeNum As Integer, entry As String, useShortDescription As Boolean, promptToAdd As Boolean, checkSecurity As Boolean) As Integer
            Dim id As Integer
            If String.IsNullOrEmpty(entry) OrElse IsTableEntry(sessionContext, codeTableServer, codeNum, entry, useShortDescription, id) Then Return id
            Dim newEntry As New CTableEntry
            newEntry.Init(sessionContext)
            newEntry.Fields(ETableEntryFields.CODETABLESID) = codeNum
            newEntry.Fields(ETableEntryFields.LONGDESCRIPTION) = entry
            newEntry.Save()
            Return newEntry.RowID
        End Function

    End Class

End Namespace
