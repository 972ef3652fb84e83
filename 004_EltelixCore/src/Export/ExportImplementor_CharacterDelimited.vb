' Writes delimited text files, comma-separated with double quotes by default, for the export
' framework. The class handles the base OnExportBegin event. HandleExport picks the data source
' carried by the event arguments, checking reader, then DataTable, then ADO recordset. Each writer
' emits an optional header line built by GetHeaderLine, then one line per row, and reports the row
' count through SetNumberOfRecordsExported. Separator, UseQuotes and CreateHeader are read while
' writing, so they must be set before ExportData is called; afterwards the finished file can be
' passed to the shell to open.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Namespace Export
    Public Class ExportImplementor_CharacterDelimited
        Inherits ExportImplementorBase

        ''' <summary>
        ''' Holds one character, or a tab or space chosen through the Separator property. It goes
        ''' between fields, never before the first one.
        ''' </summary>
        Private m_sSeparator As String = ","
        Private m_bUseQuotes As Boolean = True
        Private m_bCreateHeader As Boolean
        ''' <summary>
        ''' The UseQuotes setter keeps this in step with m_bUseQuotes: a double quote when quoting,
        ''' an empty string otherwise. That lets the same concatenations produce either quoted or
        ''' bare fields.
        ''' </summary>
        Private m_sQuote As String = """"
        Private m_oParent As ExportWriter
        Private m_iNumberOfRecordsExported As Integer
        Private m_bOpenInExcel As Boolean

        Friend Sub New(ByVal oParent As ExportWriter)
            MyBase.New(oParent)

        End Sub

        ''' <summary>
        ''' Builds the header from the first iMaxcols field names, each wrapped in m_sQuote and
        ''' joined by m_sSeparator. With default settings, columns Id and Name give "Id","Name".
        ''' </summary>
        Private Function GetHeaderLine(ByVal oADORecordset As ADODB.Recordset, ByVal iMaxcols As Integer) As String
            'Writes the header fields
            Dim i As Integer
            Dim sReturn As New System.Text.StringBuilder
            With oADORecordset
                For i = 0 To iMaxcols - 1
                    ' The separator is added only once the builder already holds text, so the
                    ' first name gets no leading separator.
                    If sReturn.Length > 0 Then
                        sReturn.Append(m_sSeparator & m_sQuote & .Fields(i).Name & m_sQuote)
                    Else
                        sReturn.Append(m_sQuote & .Fields(i).Name & m_sQuote)
                    End If
                Next
            End With
            Return sReturn.ToString
        End Function

        ''' <summary>
        ''' Same layout for a SqlDataReader, reading names with GetName. The caller passes
        ''' FieldCount, so every column is covered.
        ''' </summary>
        Private Function GetHeaderLine(ByVal oReader As Data.SqlClient.SqlDataReader, ByVal iMaxcols As Integer) As String
            'Writes the header fields
            Dim i As Integer
            Dim sReturn As New System.Text.StringBuilder
            With oReader
                For i = 0 To iMaxcols - 1
                    If sReturn.Length > 0 Then
                        sReturn.Append(m_sSeparator & m_sQuote & .GetName(i) & m_sQuote)
                    Else
                        sReturn.Append(m_sQuote & .GetName(i) & m_sQuote)
                    End If
                Next
            End With
            Return sReturn.ToString
        End Function

        ''' <summary>
        ''' The DataTable variant walks every column instead of taking a count.
        ''' </summary>
        Private Function GetHeaderLine(ByVal oDataTable As Data.DataTable) As String
            Dim oColumn As System.Data.DataColumn

            Dim sReturn As New System.Text.StringBuilder
            For Each oColumn In oDataTable.Columns
                If sReturn.Length > 0 Then
                    sReturn.Append(m_sSeparator & m_sQuote & oColumn.ColumnName & m_sQuote)
                Else
                    sReturn.Append(m_sQuote & oColumn.ColumnName & m_sQuote)
                End If
            Next

            Return sReturn.ToString
        End Function

        ''' <summary>
        ''' Accepts either a one-character value from the allowed set or the case-insensitive
        ''' keywords {SPACE} and {TAB}; anything else throws. For example ";" is kept as is, "{tab}"
        ''' becomes a tab character, and "x" or "||" is rejected.
        ''' </summary>
        Public Property Separator() As String
            Get
                Return m_sSeparator
            End Get
            Set(ByVal Value As String)
                If Len(Value) > 1 Then
                    Select Case Value.ToUpper
                        Case "{SPACE}"
                            m_sSeparator = " "
                        Case "{TAB}"
                            m_sSeparator = vbTab
                        Case Else
                            Throw New Exception("Invalid separator character")
                    End Select
                Else
                    ' The pattern is unanchored, but the value here is at most one character. It
                    ' therefore matches only when that character is one of : , ; ! | @ ( ) tab or
                    ' space.
                    If Regex.IsMatch(Value, "[:,;!|@\(\)\t\x20]") Then
                        m_sSeparator = Value
                    Else
                        Throw New Exception("Invalid separator character")
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Changing this also changes m_sQuote, which drives both field wrapping and the quote
        ''' doubling in HandleExport.
        ''' </summary>
        Public Property UseQuotes() As Boolean
            Get
                Return m_bUseQuotes
            End Get
            Set(ByVal Value As Boolean)
                m_bUseQuotes = Value
                If m_bUseQuotes Then
                    m_sQuote = """"
                Else
                    m_sQuote = ""
                End If
            End Set
        End Property

        Public Property CreateHeader() As Boolean
            Get
                Return m_bCreateHeader
            End Get
            Set(ByVal Value As Boolean)
                m_bCreateHeader = Value
            End Set
        End Property

        ''' <summary>
        ''' When true, the event handler passes the finished file to Process.Start after writing.
        ''' </summary>
        Public Property OpenInExcel() As Boolean
            Get
                Return m_bOpenInExcel
            End Get
            Set(ByVal Value As Boolean)
                m_bOpenInExcel = Value
            End Set
        End Property

        ''' <summary>
        ''' Dispatches on whichever source the event arguments carry. If none is set, no file is
        ''' written and the exported count is left as it was.
        ''' </summary>
        Protected Sub HandleExport(ByVal e As OnExportBeginEventArgs)
            ' Built at call time, so quote doubling follows the current UseQuotes setting. With
            ' quotes on, the value He said "hi" is written as "He said ""hi""".
            Dim sEscapedQuote As String = m_sQuote & m_sQuote
            Dim iCol As Integer
            Dim iColCount As Integer
            Dim oStringWriter As StreamWriter
            Dim oLine As Text.StringBuilder
            Dim sDumbQuote As String
            Dim sQuoteBuntReplacement As String
            Dim iNumberOfRecordsExported As Integer

            ' Each occurrence of this character in a text value is turned into a line feed before
            ' quotes are doubled.
            sDumbQuote = Chr(182)
            sQuoteBuntReplacement = vbLf

            If Not e.DataReader Is Nothing Then
                Try
                    ' Append is False, so the file is created or truncated, and it is written in
                    ' the parent writer's encoding.
                    oStringWriter = New StreamWriter(e.FileName, False, Parent.Encoding)
                    oLine = New Text.StringBuilder
                    With e.DataReader

                        iColCount = .FieldCount
                        If m_bCreateHeader Then
                            oStringWriter.WriteLine(GetHeaderLine(e.DataReader, iColCount))
                        End If

                        Do While .Read
                            For iCol = 0 To iColCount - 1
                                If iCol > 0 Then
                                    oLine.Append(m_sSeparator)
                                End If
                                ' A null becomes an empty field: two quote characters with
                                ' UseQuotes on, nothing at all with it off.
                                If .IsDBNull(iCol) Then
                                    oLine.Append(m_sQuote)
                                    oLine.Append("")
                                    oLine.Append(m_sQuote)
                                ' Array-typed columns, such as binary data, are written as Base64
                                ' text so the line holds no raw bytes.
                                ElseIf .GetFieldType(iCol).IsArray Then
                                    oLine.Append(m_sQuote)
                                    oLine.Append(Convert.ToBase64String(.GetValue(iCol)))
                                    oLine.Append(m_sQuote)
                                Else
                                    oLine.Append(m_sQuote)
                                    ' Other values are converted to text by Replace's implicit
                                    ' string conversion. The special character is swapped first,
                                    ' then quotes are doubled.
                                    oLine.Append(Replace(Replace(.GetValue(iCol), sDumbQuote, sQuoteBuntReplacement), m_sQuote, sEscapedQuote))
                                    oLine.Append(m_sQuote)
                                End If
                            Next
                            oStringWriter.WriteLine(oLine.ToString)
                            iNumberOfRecordsExported += 1
                            ' Clears the builder so that it is reused for the next row.
                            oLine.Remove(0, oLine.Length)
                        Loop
                        ' Reached only after the last row; if reading or writing throws, the count
                        ' is not updated.
                        SetNumberOfRecordsExported(iNumberOfRecordsExported)
                    End With
                Finally
                    ' Closing flushes buffered output. The writer is closed even when an exception
                    ' escapes the loop.
                    If Not oStringWriter Is Nothing Then
                        oStringWriter.Close()
                    End If
                End Try
            ElseIf Not e.DataTable Is Nothing Then
                ExportWithDataTable(e.DataTable, e.FileName)
            ElseIf Not e.ADORecordset Is Nothing Then
                ExportWithADORecordset(e.ADORecordset, e.FileName)
            End If
        End Sub
        ''' <summary>
        ''' Wired through Handles MyBase.OnExportBegin and run inside ExportData, so exceptions from
        ''' writing reach the ExportData caller.
        ''' </summary>
        Private Sub ExportImplementor_CharacterDelimited_OnExportBegin(ByVal oSender As Object, ByVal e As OnExportBeginEventArgs) Handles MyBase.OnExportBegin
            HandleExport(e)

            If m_bOpenInExcel Then
                Try
                    ' Opens the file with whatever program the shell associates with its
                    ' extension. A failure to launch is ignored, so the completed export still
                    ' stands.
                    Process.Start(e.FileName)
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Writes a DataTable row by row, handling nulls and arrays as the reader path does. Text
        ''' values are appended as they are, without the special-character swap or quote doubling.
        ''' File.CreateText picks the encoding here rather than Parent.Encoding.
        ''' </summary>
        Private Sub ExportWithDataTable(ByVal oDataTable As Data.DataTable, ByVal sFileName As String)
            Dim ioStream As StreamWriter = IO.File.CreateText(sFileName)
            Dim oLine As New Text.StringBuilder
            Dim iCol As Integer
            Dim iColCount As Integer
            Dim iNumberOfRecordsExported As Integer

            Try
                With oDataTable
                    iColCount = .Columns.Count

                    If m_bCreateHeader Then
                        ioStream.WriteLine(GetHeaderLine(oDataTable))
                    End If
                    Dim oRow As Data.DataRow
                    For Each oRow In .Rows
                        For iCol = 0 To iColCount - 1
                            ' The first column gets no leading separator; a null in it is written
                            ' as an empty quoted field through IIf.
                            If iCol = 0 Then
                                If IsArray(oRow(iCol)) Then
                                    oLine.Append(m_sQuote & IIf(IsDBNull(oRow(iCol)), "", Convert.ToBase64String(oRow(iCol))) & m_sQuote)
                                Else
                                    oLine.Append(m_sQuote & IIf(IsDBNull(oRow(iCol)), "", oRow(iCol)) & m_sQuote)
                                End If
                            Else
                                If IsDBNull(oRow(iCol)) Then
                                    oLine.Append(m_sSeparator & m_sQuote & "" & m_sQuote)
                                ElseIf IsArray(oRow(iCol)) Then
                                    oLine.Append(m_sSeparator & m_sQuote & Convert.ToBase64String(oRow(iCol)) & m_sQuote)
                                Else
                                    oLine.Append(m_sSeparator & m_sQuote & oRow(iCol) & m_sQuote)
                                End If
                            End If
                        Next
                        ioStream.WriteLine(oLine.ToString)
                        iNumberOfRecordsExported += 1
                        oLine.Remove(0, oLine.Length)
                    Next
                    SetNumberOfRecordsExported(iNumberOfRecordsExported)
                End With
            Finally
                If ioStream IsNot Nothing Then
                    ioStream.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Writes from the recordset's current cursor position through EOF, so rows before the
        ''' cursor are not exported and the recordset is left at EOF.
        ''' </summary>
        Private Sub ExportWithADORecordset(ByVal oADORecordset As ADODB.Recordset, ByVal sFileName As String)
            Dim iNumberOfRecordsExported As Integer
            Dim iCol As Integer
            Dim iColCount As Integer
            Dim ioStream As StreamWriter = IO.File.CreateText(sFileName)
            Dim sLine As New Text.StringBuilder

            Try
                With oADORecordset
                    iColCount = .Fields.Count
                    If m_bCreateHeader Then
                        ioStream.WriteLine(GetHeaderLine(oADORecordset, iColCount))
                    End If
                    Do While Not .EOF
                        For iCol = 0 To iColCount - 1
                            If iCol = 0 Then
                                If IsArray(.Fields(iCol).Value) Then
                                    sLine.Append(m_sQuote & IIf(IsDBNull(.Fields(iCol).Value), "", Convert.ToBase64String(.Fields(iCol).Value)) & m_sQuote)
                                Else
                                    sLine.Append(m_sQuote & IIf(IsDBNull(.Fields(iCol).Value), "", .Fields(iCol).Value) & m_sQuote)
                                End If
                            Else
                                If IsDBNull(.Fields(iCol).Value) Then
                                    sLine.Append(m_sSeparator & m_sQuote & "" & m_sQuote)
                                ElseIf IsArray(.Fields(iCol).Value) Then
                                    sLine.Append(m_sSeparator & m_sQuote & Convert.ToBase64String(.Fields(iCol).Value) & m_sQuote)
                                Else
                                    sLine.Append(m_sSeparator & m_sQuote & .Fields(iCol).Value & m_sQuote)
                                End If
                            End If
                        Next
                        ioStream.WriteLine(sLine.ToString)
                        iNumberOfRecordsExported += 1
                        sLine.Remove(0, sLine.Length)
                        ' Advances the cursor; without it the loop would never reach EOF.
                        .MoveNext()
                    Loop
                    SetNumberOfRecordsExported(iNumberOfRecordsExported)

                End With
            Finally
                If ioStream IsNot Nothing Then
                    ioStream.Close()
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Reports that this format has settable options: separator, quoting, header and opening
        ''' the file.
        ''' </summary>
        Public Overrides ReadOnly Property SupportsOptions() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultExtension() As String
            Get
                Return ".csv"
            End Get
        End Property

        Public Overrides ReadOnly Property ExportFormatName() As String
            Get
                Return "Character Delimited"
            End Get
        End Property
    End Class
End Namespace
