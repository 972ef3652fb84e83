' Defines the shared front end for all export formats. A caller passes one of four sources to an
' ExportData overload: a SqlDataReader, a DataTable, an ADODB recordset, or SQL text plus a
' connection. Each overload first clears the way for the target file, then wraps the source and
' file name in an OnExportBeginEventArgs and raises the protected OnExportBegin event. A derived
' format class handles that event to write the file. RaiseEvent is synchronous, so writing
' finishes before ExportData returns, and the handler reports its row count back through
' SetNumberOfRecordsExported.
Namespace Export

    ''' <summary>
    ''' Each instance carries one data source. Each constructor fills only its own source field and
    ''' the file name, so handlers test which of DataReader, DataTable or ADORecordset is set; the
    ''' other two stay Nothing.
    ''' </summary>
    Public Class OnExportBeginEventArgs
        Inherits System.EventArgs

        Private m_oDataReader As Data.SqlClient.SqlDataReader
        Private m_sFileName As String
        Private m_oCommand As Data.SqlClient.SqlCommand
        Private m_oDataTable As Data.DataTable
        Private m_oADORecordSet As ADODB.Recordset

        Public ReadOnly Property DataReader() As Data.SqlClient.SqlDataReader
            Get
                Return m_oDataReader
            End Get
        End Property
        Public ReadOnly Property FileName() As String
            Get
                Return m_sFileName
            End Get
        End Property
        ''' <summary>
        ''' Only the reader constructor sets this; for DataTable and recordset exports it stays
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property ActiveSQLCommand() As Data.SqlClient.SqlCommand
            Get
                Return m_oCommand
            End Get
        End Property
        Public ReadOnly Property DataTable() As Data.DataTable
            Get
                Return m_oDataTable
            End Get
        End Property
        Public ReadOnly Property ADORecordset() As ADODB.Recordset
            Get
                Return m_oADORecordSet
            End Get
        End Property

        Public Sub New(ByVal oReader As Data.SqlClient.SqlDataReader, ByVal sFileName As String, ByVal oCommand As Data.SqlClient.SqlCommand)
            m_sFileName = sFileName
            m_oDataReader = oReader
            m_oCommand = oCommand
        End Sub

        Public Sub New(ByVal oDataTable As Data.DataTable, ByVal sFileName As String)
            m_sFileName = sFileName
            m_oDataTable = oDataTable
        End Sub

        Public Sub New(ByVal oADORecordSet As ADODB.Recordset, ByVal sFileName As String)
            m_sFileName = sFileName
            m_oADORecordSet = oADORecordSet
        End Sub
    End Class

    Public MustInherit Class ExportImplementorBase
        ''' <summary>
        ''' Protected, so only this class raises it and only derived classes can attach to it,
        ''' through Handles MyBase.OnExportBegin.
        ''' </summary>
        Protected Event OnExportBegin(ByVal oSender As Object, ByVal e As OnExportBeginEventArgs)

        Private m_oParent As ExportWriter
        Private m_oCommand As Data.SqlClient.SqlCommand
        ''' <summary>
        ''' Stays 0 until a derived handler calls SetNumberOfRecordsExported; nothing in this class
        ''' resets it between exports.
        ''' </summary>
        Private m_iNumberOfRecordsExported As Integer

        ''' <summary>
        ''' Each format class supplies its own values for this property and the two below.
        ''' </summary>
        Public MustOverride ReadOnly Property SupportsOptions() As Boolean

        Public MustOverride ReadOnly Property DefaultExtension() As String

        Public MustOverride ReadOnly Property ExportFormatName() As String

        ''' <summary>
        ''' Friend, so implementors can be created only inside this assembly. The parent supplies
        ''' ExportFormat and is exposed to derived classes through Parent.
        ''' </summary>
        Friend Sub New(ByVal oParent As ExportWriter)
            m_oParent = oParent
        End Sub

        Protected Sub SetNumberOfRecordsExported(ByVal iValue As Integer)
            m_iNumberOfRecordsExported = iValue
        End Sub

        ''' --------------------------------------------------------------------------------
        ''' <param name="oSQLReader">
        '''   a sql reader that contains the records to be exported
        ''' </param>
        ''' <param name="bOverWrite">
        '''   if the file exists and can not be deleted, then an error occurs
        '''   if overwrite is false and the file exists, then an error occurs
        ''' </param>
        ''' --------------------------------------------------------------------------------
        Public Sub ExportData(ByVal oSQLReader As Data.SqlClient.SqlDataReader, ByVal sFileName As String, Optional ByVal bOverWrite As Boolean = True)
            ' With bOverWrite, an existing file is deleted before the event is raised; a failed
            ' delete is wrapped in a EltelixException. Without bOverWrite, an existing file
            ' raises an exception and nothing is written.
            If IO.File.Exists(sFileName) Then
                If bOverWrite Then
                    Try
                        IO.File.Delete(sFileName)
                    Catch ez As Exception
                        Throw New Exceptions.EltelixException("File '" & sFileName & "' already exists and cannot be deleted.", ez)
                    End Try
                Else
                    Throw New Exceptions.EltelixException("File '" & sFileName & "' already exists.")
                End If
            End If

            ' When reached through the SQL-text overload, this passes the command that overload
            ' just created. On a direct call it passes whatever m_oCommand last held, which may be
            ' Nothing.
            RaiseEvent OnExportBegin(Me, New OnExportBeginEventArgs(oSQLReader, sFileName, m_oCommand))
        End Sub

        ''' <summary>
        ''' Runs sSQL on the supplied connection and hands the reader to the reader overload, so the
        ''' same overwrite rules apply.
        ''' </summary>
        Public Sub ExportData(ByVal sSQL As String, ByVal oConnection As Data.SqlClient.SqlConnection, ByVal sfileName As String, Optional ByVal bOverWrite As Boolean = True)
            Dim oReader As Data.SqlClient.SqlDataReader
            Try
                ' Kept in the field rather than a local so that the reader overload can pass it on
                ' in the event arguments.
                m_oCommand = oConnection.CreateCommand
                With m_oCommand
                    .CommandText = sSQL
                    ' if this is a XML export with multiple result sets
                    ' the you should not create a reader because XML
                    ' export will create it's own data readers as needed
                    If m_oParent.ExportFormat <> ExportFormats.XML Then
                        oReader = .ExecuteReader
                    End If
                End With

                ' For XML output oReader is still Nothing here, so the handler receives arguments
                ' with no reader and only ActiveSQLCommand to work from.
                ExportData(oReader, sfileName, bOverWrite)
            Finally
                ' Runs only after the event handlers have finished, because RaiseEvent is
                ' synchronous. The command is disposed and the reader closed whether the export
                ' succeeded or threw.
                If Not m_oCommand Is Nothing Then m_oCommand.Dispose()
                If Not oReader Is Nothing Then
                    oReader.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the same overwrite rules as the reader overload, then raises the event with
        ''' arguments that carry only the DataTable.
        ''' </summary>
        Public Sub ExportData(ByVal oDataTable As Data.DataTable, ByVal sfileName As String, Optional ByVal bOverWrite As Boolean = True)
            If IO.File.Exists(sfileName) Then
                If bOverWrite Then
                    Try
                        IO.File.Delete(sfileName)
                    Catch ez As Exception
                        Throw New Exceptions.EltelixException("File '" & sfileName & "' already exists and cannot be deleted.", ez)
                    End Try
                Else
                    Throw New Exceptions.EltelixException("File '" & sfileName & "' already exists.")
                End If
            End If

            RaiseEvent OnExportBegin(Me, New OnExportBeginEventArgs(oDataTable, sfileName))
        End Sub

        ''' <summary>
        ''' Applies the same overwrite rules again, then raises the event with arguments that carry
        ''' only the ADO recordset.
        ''' </summary>
        Public Sub ExportData(ByVal oADORecordSet As ADODB.Recordset, ByVal sfileName As String, Optional ByVal bOverWrite As Boolean = True)
            If IO.File.Exists(sfileName) Then
                If bOverWrite Then
                    Try
                        IO.File.Delete(sfileName)
                    Catch ez As Exception
                        Throw New Exceptions.EltelixException("File '" & sfileName & "' already exists and cannot be deleted.", ez)
                    End Try
                Else
                    Throw New Exceptions.EltelixException("File '" & sfileName & "' already exists.")
                End If
            End If

            RaiseEvent OnExportBegin(Me, New OnExportBeginEventArgs(oADORecordSet, sfileName))

        End Sub

        ''' <summary>
        ''' Delegates to the owning writer, so this value follows any change to the parent's format.
        ''' </summary>
        Public ReadOnly Property ExportFormat() As ExportFormats
            Get
                Return m_oParent.ExportFormat
            End Get
        End Property

        Public ReadOnly Property NumberOfRecordsExported() As Integer
            Get
                Return m_iNumberOfRecordsExported
            End Get
        End Property

        Protected ReadOnly Property Parent() As ExportWriter
            Get
                Return m_oParent
            End Get
        End Property


    End Class
End Namespace
