' Exports query results or in-memory data to XML files through two implementors that hook into a
' shared export writer by handling its OnExportBegin event. The first lets ADO.NET serialize a
' whole DataSet, optionally with an inline schema; when no DataTable is supplied, it fills that
' DataSet from the event's SqlCommand. The second streams rows by hand through an XmlTextWriter
' from a data reader, a DataTable or an ADO recordset, writing one element per row and one child
' element per column. Both take the target file name and data source from the event arguments, and
' the second reports its row count back to the base class.
Option Compare Text
Option Explicit On

Imports System.IO
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Eltelix.Core.Exceptions

Namespace Export

    ''' <summary>
    ''' You can export the contents of your SQL statement to an XML stream (SqlClient only)
    '''  This class instantiates a dataset and writes its contents, optionally with the schema.
    ''' </summary>
    Public Class ExportImplementor_XML
        Inherits ExportImplementorBase

        ''' <summary>
        ''' Holds the write mode passed to WriteXml; IncludeSchema only toggles it between
        ''' WriteSchema and IgnoreSchema, so the default export has no schema.
        ''' </summary>
        Private m_iSchemaFlag As System.Data.XmlWriteMode = XmlWriteMode.IgnoreSchema
        ''' <summary>
        ''' When non-empty, this becomes the DataSet name and therefore the root element of the
        ''' written XML.
        ''' </summary>
        Private m_sTablename As String = ""

        Friend Sub New( _
            ByVal oParent As ExportWriter)
            MyBase.New(oParent)
        End Sub

        ''' <summary>
        ''' Runs when the base raises OnExportBegin. A supplied DataTable takes priority over the
        ''' SQL command, and in that case its whole parent DataSet is written, including any other
        ''' tables it holds.
        ''' </summary>
        Private Overloads Sub ExportImplementor_XML_OnExportBegin( _
                                                ByVal oSender As Object, _
                                                ByVal e As Eltelix.Core.Export.OnExportBeginEventArgs) Handles Me.OnExportBegin

            If Not e.DataTable Is Nothing Then
                If Not e.DataTable.DataSet Is Nothing Then
                    e.DataTable.DataSet.WriteXml(e.FileName, m_iSchemaFlag)
                Else
                    Throw New Exception("You can only export DataTables to XML if the DataSet object is set. If the DataTable does not contain a valid DataSet object, use XMLTextWriter instead.")
                End If
            Else
                ' The adapter is created before the Try so the Finally block can always dispose
                ' it, even when the command check throws.
                Dim oCmd As SqlClient.SqlDataAdapter = New System.Data.SqlClient.SqlDataAdapter
                Dim oDS As DataSet
                If Len(m_sTablename) > 0 Then
                    oDS = New DataSet(m_sTablename)
                Else
                    oDS = New DataSet
                End If
                Try
                    ' Without a command there is nothing to fill from, so the export stops before
                    ' any file is touched.
                    If e.ActiveSQLCommand Is Nothing Then
                        Throw New EltelixException("A connection object is required to export to XML. Cast the implementor class to 'ExportImplementor_XML' and call one of the ExportData methods exposed there.")
                    End If
                    oCmd.SelectCommand = e.ActiveSQLCommand
                    ' Fill runs the command and loads every result row into memory, so the whole
                    ' result set must fit in memory before anything is written.
                    oCmd.Fill(oDS)
                    oDS.WriteXml(e.FileName, m_iSchemaFlag)
                Catch ex As Exception
                    Throw ex
                Finally
                    If Not oCmd Is Nothing Then oCmd.Dispose()
                    If Not oDS Is Nothing Then oDS.Dispose()
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Returns the default extension that should be used for writing
        ''' </summary>
        Public Overrides ReadOnly Property DefaultExtension() As String
            Get
                Return ".xml"
            End Get
        End Property

        ''' <summary>
        ''' Returns the name of the export format the Implementor class encapsulates.
        ''' </summary>
        Public Overrides ReadOnly Property ExportFormatName() As String
            Get
                Return "XML (in memory)"
            End Get
        End Property

        ''' <summary>
        ''' Property that allows someone to set the XML table name to export as
        ''' </summary>
        Public Property TableName() As String
            Get
                Return m_sTablename
            End Get
            Set(ByVal sTableName As String)
                m_sTablename = sTableName
            End Set
        End Property


        ''' <summary>
        ''' Implementor Classes can support settable options.
        ''' </summary>
        Public Overrides ReadOnly Property SupportsOptions() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Include the schema in the XML file? Default is FALSE.
        ''' </summary>
        Public Property IncludeSchema() As Boolean
            Get
                ' The IIf result is an Object that is converted back to Boolean; only WriteSchema
                ' counts as true.
                Return IIf(m_iSchemaFlag = XmlWriteMode.WriteSchema, True, False)
            End Get
            Set(ByVal bValue As Boolean)
                If bValue = True Then
                    m_iSchemaFlag = XmlWriteMode.WriteSchema
                Else
                    m_iSchemaFlag = XmlWriteMode.IgnoreSchema
                End If
            End Set

        End Property

        ''' <summary>
        ''' Overload for the base ExportData method. It can handle the specific type of SQL
        '''  connection object in an XML export
        ''' </summary>
        Public Overloads Sub _
        ExportData(ByVal sSQL As String, _
                    ByVal oConnection As System.Data.SqlClient.SqlConnection, _
                    ByVal sfileName As String, _
                    Optional ByVal bOverWrite As Boolean = True)

            ' Narrows the base overload to a SqlConnection, since the OnExportBegin handler only
            ' works with a SqlClient adapter.
            MyBase.ExportData(sSQL, oConnection, sfileName, bOverWrite)

        End Sub

        ''' <summary>
        ''' Overload for the base ExportData method. This export method can handle data tables
        '''  which contain an DataSet property.
        ''' </summary>
        Public Overloads Sub _
        ExportData(ByVal oDataTable As System.Data.DataTable, _
                    ByVal sFileName As String, _
                    Optional ByVal bOverWrite As Boolean = True)

            ' The table must belong to a DataSet, otherwise the OnExportBegin handler throws.
            MyBase.ExportData(oDataTable, sFileName, bOverWrite)

        End Sub


    End Class

    ''' <summary>
    ''' Allows you to export the data to a real XML file.
    ''' </summary>
    Public Class ExportImplementor_XMLTextWriter
        Inherits ExportImplementorBase


        ''' <summary>
        ''' Starts as Nothing; Len treats that as zero, so the first export sets it to "NewDataSet",
        ''' and the property returns that value from then on.
        ''' </summary>
        Private m_sTableName As String
        ''' <summary>
        ''' When true, the written file is handed to the shell to open once the export finishes.
        ''' </summary>
        Private m_bOpenInApplication As Boolean

        Friend Sub New(ByVal oParent As ExportWriter)
            MyBase.New(oParent)

        End Sub

        ''' <summary>
        ''' Returns the default extension that should be used for writing
        ''' </summary>
        Public Overrides ReadOnly Property DefaultExtension() As String
            Get
                Return ".xml"
            End Get
        End Property

        ''' <summary>
        ''' Returns the name of the export format the Implementor class encapsulates.
        ''' </summary>
        Public Overrides ReadOnly Property ExportFormatName() As String
            Get
                Return "XML"
            End Get
        End Property


        Public Overrides ReadOnly Property SupportsOptions() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Property OpenInApplication() As Boolean
            Get
                Return m_bOpenInApplication
            End Get
            Set(ByVal value As Boolean)
                m_bOpenInApplication = value
            End Set
        End Property


        Public Property TableName() As String
            Get
                Return m_sTableName
            End Get
            Set(ByVal value As String)
                m_sTableName = value
            End Set
        End Property

        ''' <summary>
        ''' Chooses a source in a fixed order: data reader first, then DataTable, then ADO
        ''' recordset; if none is set, no file is written. Only the reader path is written inline,
        ''' so only that path reaches the OpenInApplication step below.
        ''' </summary>
        Private Overloads Sub ExportImplementor_XMLTextWriter_OnExportBegin( _
                                                ByVal oSender As Object, _
                                                ByVal e As Eltelix.Core.Export.OnExportBeginEventArgs) Handles Me.OnExportBegin

            Dim iCount As Integer, iColumnTotal As Integer, iRowCount As Integer
            Dim oFile As System.Xml.XmlTextWriter
            Dim sColName As String
            Dim ex As Exception

            Try

                If Not e.DataReader Is Nothing Then

                    ' The writer overwrites any existing file at that path, and output is encoded
                    ' as UTF-8.
                    oFile = New System.Xml.XmlTextWriter(e.FileName, System.Text.Encoding.UTF8)
                    ' Passing True marks the document as standalone in the XML declaration.
                    oFile.WriteStartDocument(True)

                    If Len(m_sTableName) = 0 Then m_sTableName = "NewDataSet"

                    With oFile
                        .Formatting = System.Xml.Formatting.Indented
                        .WriteStartElement(m_sTableName)
                    End With

                    With e.DataReader
                        iColumnTotal = .FieldCount
                        ' Each row becomes a TABLE element under the root, so two rows with
                        ' columns Id and Name give two TABLE elements, each with Id and Name
                        ' children.
                        Do While .Read()
                            oFile.WriteStartElement("TABLE")
                            For iCount = 0 To iColumnTotal - 1
                                ' Column names are made XML-friendly by turning spaces, slashes
                                ' and parentheses into underscores; for example, "Unit Price
                                ' (EUR)" becomes "Unit_Price__EUR_". Any other character is passed
                                ' through unchanged.
                                sColName = Replace(.GetName(iCount), " ", "_")
                                sColName = Replace(sColName, "/", "_")
                                sColName = Replace(sColName, "(", "_")
                                sColName = Replace(sColName, ")", "_")
                                If IsArray(.GetValue(iCount)) Then
                                    ' Binary columns arrive as byte arrays and are written as
                                    ' Base64 text; nulls become empty elements.
                                    oFile.WriteElementString(sColName, IIf(.IsDBNull(iCount), "", Convert.ToBase64String(CType(.GetValue(iCount), Byte()))))
                                Else
                                    ' Other values go through the default string conversion, so
                                    ' numbers and dates follow the current culture's formatting.
                                    oFile.WriteElementString(sColName, IIf(.IsDBNull(iCount), "", .GetValue(iCount)))
                                End If
                            Next
                            oFile.WriteEndElement()
                            iRowCount += 1
                        Loop
                        ' The count covers only rows actually read, so an empty reader reports
                        ' zero but still writes an empty root element.
                        MyBase.SetNumberOfRecordsExported(iRowCount)
                    End With

                ElseIf Not e.DataTable Is Nothing Then
                    ExportWithDataTable(e.DataTable, e.FileName)
                ElseIf Not e.ADORecordset Is Nothing Then
                    ExportWithADORecordset(e.ADORecordset, e.FileName)
                End If

            Finally
                If Not oFile Is Nothing Then
                    With oFile
                        ' WriteEndDocument closes every element still open, so the root, and any
                        ' row cut short by an exception, is closed before the file is released.
                        .WriteEndDocument()
                        .Close()
                    End With

                    If m_bOpenInApplication Then
                        ' Opens the file with whatever application the shell associates with it;
                        ' any failure here is ignored so the export itself still counts as done.
                        Try : Process.Start(e.FileName)
                        Catch ex : End Try
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Mirrors the reader path for an in-memory DataTable, using the same root name, TABLE row
        ''' element and column-name escaping, then reports the row count to the base class.
        ''' </summary>
        Private Sub ExportWithDataTable( _
        ByVal oDataTable As DataTable, _
        ByVal sFileName As String)

            Dim iCount As Integer, iColumnTotal As Integer, iRowCount As Integer
            Dim oFile As System.Xml.XmlTextWriter
            Dim sColName As String
            Try


                oFile = New System.Xml.XmlTextWriter(sFileName, System.Text.Encoding.UTF8)
                oFile.WriteStartDocument(True)

                If Len(m_sTableName) = 0 Then m_sTableName = "NewDataSet"

                With oFile
                    .Formatting = System.Xml.Formatting.Indented
                    .WriteStartElement(m_sTableName)
                End With


                With oDataTable
                    iColumnTotal = .Columns.Count
                    Dim oDataRow As DataRow
                    For Each oDataRow In .Rows
                        oFile.WriteStartElement("TABLE")
                        For iCount = 0 To iColumnTotal - 1
                            sColName = Replace(.Columns.Item(iCount).ColumnName, " ", "_")
                            sColName = Replace(sColName, "/", "_")
                            sColName = Replace(sColName, "(", "_")
                            sColName = Replace(sColName, ")", "_")
                            ' A DBNull value is not an array, so null binary cells fall through to
                            ' the empty-string branch below.
                            If IsArray(oDataRow.Item(iCount)) Then
                                oFile.WriteElementString(sColName, Convert.ToBase64String(CType(oDataRow.Item(iCount), Byte())))
                            Else
                                oFile.WriteElementString(sColName, IIf(IsDBNull(oDataRow.Item(iCount)), "", oDataRow.Item(iCount)))
                            End If
                        Next
                        oFile.WriteEndElement()
                        iRowCount += 1
                    Next
                End With

                MyBase.SetNumberOfRecordsExported(iRowCount)

            Finally
                If Not oFile Is Nothing Then
                    With oFile
                        .WriteEndDocument()
                        .Close()
                    End With

                End If
            End Try

        End Sub
        ''' <summary>
        ''' Mirrors the reader path for an ADO recordset, using the same element layout and name
        ''' escaping.
        ''' </summary>
        Private Sub ExportWithADORecordset( _
            ByVal oADORecordset As ADODB.Recordset, _
            ByVal sFileName As String)

            Dim iCount As Integer, iColumnTotal As Integer, iRowCount As Integer
            Dim oFile As System.Xml.XmlTextWriter
            Dim sColName As String
            Try

                oFile = New System.Xml.XmlTextWriter(sFileName, System.Text.Encoding.UTF8)
                oFile.WriteStartDocument(True)

                If Len(m_sTableName) = 0 Then m_sTableName = "NewDataSet"

                With oFile
                    .Formatting = System.Xml.Formatting.Indented
                    .WriteStartElement(m_sTableName)
                End With

                With oADORecordset
                    iColumnTotal = .Fields.Count
                    ' Reading starts at the recordset's current position, not the first record,
                    ' and leaves the recordset at EOF afterwards.
                    Do While Not .EOF
                        oFile.WriteStartElement("TABLE")
                        For iCount = 0 To iColumnTotal - 1
                            sColName = Replace(.Fields(iCount).Name, " ", "_")
                            sColName = Replace(sColName, "/", "_")
                            sColName = Replace(sColName, "(", "_")
                            sColName = Replace(sColName, ")", "_")
                            If IsArray(.Fields(iCount).Value) Then
                                ' Binary field values are converted to Base64, as in the other two
                                ' paths.
                                oFile.WriteElementString(sColName, Convert.ToBase64String(CType(.Fields(iCount).Value, Byte())))
                            Else
                                oFile.WriteElementString(sColName, IIf(IsDBNull(.Fields(iCount).Value), "", .Fields(iCount).Value))
                            End If
                        Next
                        oFile.WriteEndElement()
                        iRowCount += 1
                        .MoveNext()
                    Loop
                End With

                ' The reported count is the number of records walked from the starting position to
                ' EOF.
                MyBase.SetNumberOfRecordsExported(iRowCount)

            Finally
                If Not oFile Is Nothing Then
                    With oFile
                        .WriteEndDocument()
                        .Close()
                    End With

                End If
            End Try

        End Sub


    End Class

End Namespace
