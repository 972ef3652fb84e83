' Writes the rows of a SqlDataReader, DataTable or ADO recordset into an in-memory Office Web
' Components spreadsheet, then exports that sheet to the requested file name. The handler for the
' base class's OnExportBegin event picks the source and runs the matching Export method. Each
' Export method writes an optional header row, fills cells up to a fixed row limit, reports the
' record count and saves. When pivoting is enabled, the saved file is reopened through late-bound
' Excel automation, a pivot table is built from the PivotRows, PivotColumns, PivotFilters and
' PivotData lists, and the workbook is saved again, so options and lists must be set before the
' export begins.
Option Explicit On 

Imports System
Imports System.Reflection.Missing
Imports System.Data
Imports System.Data.SqlClient 'SqlClient.SqlDataReader

Imports Eltelix.Core.Export


Namespace Export
	''' <summary>
	''' This class is used to export to an Excel file [.XLS] 
	''' Export
	''' </summary>
	Public Class ExportImplementor_Excel
		Inherits ExportImplementorBase

		''' <summary>
		''' When true, the file is handed to Excel after saving, either through the OWC export
		''' action on the plain path or through Process.Start once the pivot table has been added.
		''' </summary>
		Dim m_bOpenInExcel As Boolean = True
		''' <summary>
		''' When true, row 1 holds column names and data starts at row 2, and the reported record
		''' count then leaves that row out.
		''' </summary>
		Dim m_bCreateHeader As Boolean = True

		''' <summary>
		''' Selects the pivot path in each Export method; the four pivot lists are read only on that
		''' path.
		''' </summary>
		Dim m_bCreatePivot As Boolean = False
		''' <summary>
		''' The pivot lists are created lazily by their properties, so reading a property never
		''' yields Nothing.
		''' </summary>
		Dim m_aRows As ArrayList
		Dim m_aColumns As ArrayList
		Dim m_aData As ArrayList
		Dim m_aFilters As ArrayList

		''' <summary>
		''' Late-bound Excel.Application instance, cached by XLSApp and cleared after each pivot
		''' build.
		''' </summary>
		Private moXLSApp As Object

		'
		' Maximum number of rows to write to export
		'
		Private Const MAX_NUM_ROWS As Integer = 65536

		Friend Sub New(ByVal oParent As ExportWriter)

			MyBase.New(oParent)

		End Sub

		''' <summary>
		''' Sources are checked in a fixed order (DataReader, then DataTable, then ADO recordset),
		''' so only the first non-null one is exported; if all three are Nothing, no file is written
		''' and no count is set.
		''' </summary>
		Private Sub ExportImplementor_Excel_OnExportBegin(ByVal oSender As System.Object, ByVal e As Export.OnExportBeginEventArgs) Handles MyBase.OnExportBegin

			If Not (e.DataReader Is Nothing) Then
				ExportDataReader(e.DataReader, e.FileName)

			ElseIf Not (e.DataTable Is Nothing) Then
				ExportDataTable(e.DataTable, e.FileName)

			ElseIf Not (e.ADORecordset Is Nothing) Then

				ExportADORecordset(e.ADORecordset, e.FileName)

			End If

		End Sub

		''' <summary>
		''' Reads the reader forward once, and sheet cells are 1-based, so field i goes to column i
		''' + 1.
		''' </summary>
		Private Sub ExportDataReader(ByVal oDataReader As SqlClient.SqlDataReader, ByVal sFileName As String)

			Dim iCol As Integer
			Dim iRow As Integer
			Dim iColCount As Integer

			Dim eExportAction As Microsoft.Office.Interop.OWC.SheetExportActionEnum
			Dim oDestinationSheet As Microsoft.Office.Interop.OWC.Worksheet


			Dim oSpreadSheet As New Microsoft.Office.Interop.OWC.Spreadsheet

			' iRow counts the header as a written row, so with a header the first record lands on
			' row 2 because the loop increments before writing.
			iRow = 1
			oDestinationSheet = oSpreadSheet.ActiveSheet

			If Me.CreateHeader Then
				GetHeaderLine(oDataReader, oDestinationSheet, oDataReader.FieldCount)
			Else
				' Without a header, the increment inside the loop puts the first record on row 1.
				iRow = 0
			End If

			iColCount = oDataReader.FieldCount

			While (oDataReader.Read())

				iRow = iRow + 1

				For iCol = 0 To oDataReader.FieldCount - 1
					If oDataReader.IsDBNull(iCol) Then
						oSpreadSheet.ActiveSheet.Cells(iRow, iCol + 1) = ""
					Else
						' Numeric values of a column that is not text are written without an
						' apostrophe so the sheet can treat them as numbers.
						If IsNumeric(oDataReader.GetValue(iCol)) AndAlso Not oDataReader.GetFieldType(iCol) Is GetType(String) Then
							oSpreadSheet.ActiveSheet.Cells(iRow, iCol + 1) = oDataReader.GetValue(iCol).ToString()

						ElseIf oDataReader.GetFieldType(iCol).IsArray Then
							' Binary fields are written as Base64 text with a leading apostrophe,
							' so the sheet keeps them as text.
							oSpreadSheet.ActiveSheet.Cells(iRow, iCol + 1) = "'" & Convert.ToBase64String(CType(oDataReader.GetValue(iCol), Byte()))

						Else

							' An empty string leaves the cell untouched, which is blank in a new
							' sheet.
							If Len(oDataReader.GetValue(iCol)) > 0 Then
								'
								' Force it to be a string
								' 
								' Prepend an apostrophe in its address so any leading zeros/sign values or
								' record numbers prefixed with a symbol don't get misinterpreted as a number
								'
								oSpreadSheet.ActiveSheet.Cells(iRow, iCol + 1) = "'" & oDataReader.GetValue(iCol).ToString
							End If
						End If

					End If

				Next

				' The limit counts sheet rows, header included: with a header at most 65535
				' records are written, without one 65536, and any further records stay unread in
				' the reader.
				If iRow >= MAX_NUM_ROWS Then
					Exit While
				End If

			End While

			' The count passed here excludes the header row when one is created.
			SetNumberOfRecordsExported(CInt(IIf(Me.CreateHeader, iRow - 1, iRow)))

			' Any failure while saving or pivoting is replaced by a generic exception that names
			' the file, so the inner exception's detail is not passed on.
			Try

				' The pivot path saves first, then builds the pivot in Excel on the saved file,
				' then opens the result through the shell.
				If Me.CreatePivot Then

					'
					' Export the file in Microosft MS Excel format and save
					'
					oSpreadSheet.Export(sFileName, eExportAction, Microsoft.Office.Interop.OWC.SheetExportFormat.ssExportHTML)

					'
					' Create pivot table from exported workbook
					'
					CreatePivotTable(sFileName, iColCount, iRow)

					'
					' Open if needed
					'
					If m_bOpenInExcel Then
						System.Diagnostics.Process.Start(sFileName)
					End If

				Else

					If m_bOpenInExcel Then
						eExportAction = Microsoft.Office.Interop.OWC.SheetExportActionEnum.ssExportActionOpenInExcel
					Else
						eExportAction = Microsoft.Office.Interop.OWC.SheetExportActionEnum.ssExportActionNone
					End If
					' With ssExportActionOpenInExcel the spreadsheet component itself opens the
					' exported file after writing it.
					oSpreadSheet.Export(sFileName, eExportAction, Microsoft.Office.Interop.OWC.SheetExportFormat.ssExportHTML)

				End If

			Catch ex As Exception
				Throw New Exception("Unable to export file: " & sFileName)
			End Try

		End Sub

		''' <summary>
		''' Same layout as the reader export, but nulls become empty strings and every other value
		''' is assigned unchanged, so the sheet decides how to type it.
		''' </summary>
		Private Sub ExportDataTable(ByVal oDataTable As DataTable, ByVal sFileName As String)

			Dim oRow As DataRow
			Dim iCol As Integer
			Dim iRow As Integer
			Dim iColCount As Integer

			Dim eExportAction As Microsoft.Office.Interop.OWC.SheetExportActionEnum
			Dim oDestinationSheet As Microsoft.Office.Interop.OWC.Worksheet

			Dim oSpreadSheet As New Microsoft.Office.Interop.OWC.Spreadsheet

			iColCount = oDataTable.Columns.Count
			oDestinationSheet = oSpreadSheet.ActiveSheet

			If Me.CreateHeader Then
				' iRow starts at 0 by default, so without a header the first data row goes to
				' sheet row 1.
				iRow = 1
				GetHeaderLine(oDataTable, oDestinationSheet)
			End If

			For Each oRow In oDataTable.Rows
				iRow = iRow + 1

				For iCol = 0 To iColCount - 1
					oDestinationSheet.Cells(iRow, iCol + 1) = IIf(IsDBNull(oRow.Item(iCol)), "", oRow.Item(iCol))
				Next

				If iRow >= MAX_NUM_ROWS Then
					Exit For
				End If

			Next

			' Example: with a header and three rows written, iRow ends at 4 and the reported count
			' is 3.
			SetNumberOfRecordsExported(CInt(IIf(Me.CreateHeader, iRow - 1, iRow)))

			Try

				If Me.CreatePivot Then

					'
					' Export Worksheet in Microosft MS Excel format and save
					'
					oSpreadSheet.Export(sFileName, Microsoft.Office.Interop.OWC.SheetExportActionEnum.ssExportActionNone, Microsoft.Office.Interop.OWC.SheetExportFormat.ssExportHTML)

					'
					' Create the pivot table needed using Microsoft Excel
					'
					CreatePivotTable(sFileName, iColCount, iRow)

					'
					' Finally open the file in Microsoft MS Excel if desired
					'
					If m_bOpenInExcel Then
						System.Diagnostics.Process.Start(sFileName)
					End If

				Else

					If m_bOpenInExcel Then
						eExportAction = Microsoft.Office.Interop.OWC.SheetExportActionEnum.ssExportActionOpenInExcel
					Else
						eExportAction = Microsoft.Office.Interop.OWC.SheetExportActionEnum.ssExportActionNone
					End If
					oSpreadSheet.Export(sFileName, eExportAction, Microsoft.Office.Interop.OWC.SheetExportFormat.ssExportHTML)

				End If

			Catch ex As Exception
				Throw New Exception("Unable to export file: " & sFileName)
			End Try

		End Sub

		''' <summary>
		''' Walks the recordset from its current position to EOF, leaving the caller's recordset
		''' positioned where the walk stopped.
		''' </summary>
		Private Sub ExportADORecordset(ByVal oADORecordset As ADODB.Recordset, ByVal sFileName As String)

			Dim iCol As Integer
			Dim iRow As Integer
			Dim iColCount As Integer

			Dim eExportAction As Microsoft.Office.Interop.OWC.SheetExportActionEnum
			Dim oDestinationSheet As Microsoft.Office.Interop.OWC.Worksheet

			Dim oSpreadSheet As New Microsoft.Office.Interop.OWC.Spreadsheet

			iColCount = oADORecordset.Fields.Count
			oDestinationSheet = oSpreadSheet.ActiveSheet

			If Me.CreateHeader Then
				iRow = 1
				GetHeaderLine(oADORecordset, oDestinationSheet, iColCount)
			End If


			With oADORecordset
				While (Not .EOF)

					iRow = iRow + 1

					For iCol = 0 To iColCount - 1
						oDestinationSheet.Cells(iRow, iCol + 1) = IIf(IsDBNull(.Fields(iCol).Value), "", .Fields(iCol).Value)
					Next

					' Checked before MoveNext, so reaching the limit leaves the recordset on the
					' last written record rather than past it.
					If iRow >= MAX_NUM_ROWS Then
						Exit While
					End If

					.MoveNext()
				End While
			End With

			SetNumberOfRecordsExported(CInt(IIf(Me.CreateHeader, iRow - 1, iRow)))

			Try

				If Me.CreatePivot Then

					'
					' Export Worksheet in Microosft MS Excel format and save
					'
					oSpreadSheet.Export(sFileName, Microsoft.Office.Interop.OWC.SheetExportActionEnum.ssExportActionNone, Microsoft.Office.Interop.OWC.SheetExportFormat.ssExportHTML)

					'
					' Create the pivot table needed using Microsoft Excel
					'
					CreatePivotTable(sFileName, iColCount, iRow)

					'
					' Finally open the file in Microsoft MS Excel if desired
					'
					If m_bOpenInExcel Then
						System.Diagnostics.Process.Start(sFileName)
					End If

				Else

					If m_bOpenInExcel Then
						eExportAction = Microsoft.Office.Interop.OWC.SheetExportActionEnum.ssExportActionOpenInExcel
					Else
						eExportAction = Microsoft.Office.Interop.OWC.SheetExportActionEnum.ssExportActionNone
					End If
					oSpreadSheet.Export(sFileName, eExportAction, Microsoft.Office.Interop.OWC.SheetExportFormat.ssExportHTML)

				End If

			Catch ex As Exception
				Throw New Exception("Unable to export file: " & sFileName)
			End Try

		End Sub

		''' <summary>
		''' Creates Excel by ProgID on first use only; alerts are turned off so Excel shows no
		''' prompts while the workbook is saved and closed in CreatePivotTable.
		''' </summary>
		Private Function XLSApp() As Object

			If moXLSApp Is Nothing Then
				moXLSApp = CreateObject("Excel.Application")
				moXLSApp.DisplayAlerts = False
			End If

			Return moXLSApp

		End Function

		''' <summary>
		''' Converts a 1-based column number into one or two Excel column letters. Example: 1 gives
		''' A; 26 gives iLoop 1 and iRem 0, so the prefix stays empty and the result is Z; 28 gives
		''' AB; 52 gives iLoop 2 and iRem 0, prefix A, so AZ.
		''' </summary>
		Private Function GetExcelColumn(ByVal iCol As Integer) As String

			Dim iLoop As Integer
			Dim iMax As Integer
			Dim iRem As Integer


			iMax = 26
			iLoop = iCol \ iMax
			iRem = iCol Mod iMax

			If iLoop = 0 Then
				Return Chr(iRem + 64)
			ElseIf iRem = 0 Then

				If iLoop > 1 Then
					' Assigning to the function name sets the return variable; when iLoop is 1 it
					' stays empty and concatenates as nothing.
					GetExcelColumn = Chr(iLoop - 1 + 64)
				End If

				Return GetExcelColumn & Chr(iMax + 64)
			Else
				Return Chr(iLoop + 64) & Chr(iRem + 64)
			End If

		End Function

		''' <summary>
		''' Opens the saved file in Excel and takes whole columns A through the last exported column
		''' of the first worksheet as the pivot source. It places the table at row 3, column 1 of
		''' the second worksheet, then assigns fields to areas in list order.
		''' </summary>
		Private Sub CreatePivotTable(ByVal sFileName As String, ByVal iNumColumns As Integer, ByVal iNumRows As Integer)

			Dim xlWb As Object
			Dim xlDestination As Object
			Dim xlPc As Object
			Dim xlDataRange As Object

			Dim oDestinationSheet As String = "PivotTable1"
			Dim iPos As Integer
			Dim xlV, xlR, xlC As String
			Dim oV() As String
			Dim [oR] As String

			Try

				xlWb = XLSApp.WorkBooks.Open(sFileName)
				xlDestination = xlWb.worksheets.item(1)
				xlDataRange = xlWb.worksheets.item(2)

				'
				' Set cache
				'
				xlPc = xlWb.PivotCaches.Add(SourceType:=1, SourceData:=xlDestination.Name & "!$A:$" & GetExcelColumn(iNumColumns))

				' The TableName given here is also the key used below to look the table up on the
				' second worksheet.
				xlPc.CreatePivotTable(TableDestination:=xlDataRange.name & "!R3C1", TableName:=oDestinationSheet)

				'
				' Create Rows
				'
				For Each xlR In PivotRows

					' Orientation values follow Excel's XlPivotFieldOrientation (1 row, 2 column,
					' 3 page filter), and positions count up from 1 within each area.
					With xlDataRange.PivotTables(oDestinationSheet).PivotFields(xlR)

						iPos = iPos + 1
						.Orientation = 1
						.Position = iPos

					End With

				Next
				'
				' Create Columns
				'
				iPos = 0
				For Each xlC In PivotColumns

					With xlDataRange.PivotTables(oDestinationSheet).PivotFields(xlC)

						iPos = iPos + 1
						.Orientation = 2
						.Position = iPos

					End With

				Next
				'
				' Create Filters
				'
				iPos = 0
				For Each xlV In PivotFilters

					With xlDataRange.PivotTables(oDestinationSheet).PivotFields(xlV)

						iPos = iPos + 1
						.Orientation = 3
						.Position = iPos

					End With

				Next
				'
				' Create data
				'
				iPos = 0
				For Each [oR] In PivotData

					' Each PivotData entry is "FieldName,Function", where Function is the numeric
					' Excel consolidation function; only the first two comma-separated parts are
					' used.
					oV = [oR].Split(",")

					With xlDataRange.PivotTables(oDestinationSheet)

						iPos = iPos + 1

						' The same number drives both the caption, through ExcelAggregateText, and
						' the aggregation; for a field Amount with the sum function the caption is
						' "Sum of Amount".
						.AddDataField(xlDataRange.PivotTables(oDestinationSheet).PivotFields(oV(0)), ExcelAggregateText(oV(1)) & oV(0), CInt(oV(1)))

					End With

				Next

				'
				' Refresh cache
				'
				xlDataRange.PivotTables(oDestinationSheet).PivotCache.RefreshOnFileOpen = True

			Catch Ex As Exception
				' Rethrown so the caller's handler wraps it with the file name, and the Finally
				' block still runs.
				Throw
			Finally
				If Not xlWb Is Nothing Then
					' Closing with True saves the pivot changes back into the same file, which the
					' caller may then open.
					xlWb.close(True)
				End If
				' Clearing the cache means the next pivot build starts a new Excel instance
				' through XLSApp.
				moXLSApp = Nothing
			End Try

		End Sub

		''' <summary>
		''' Maps a consolidation function to a caption prefix. Both count variants share "Count of
		''' ", xlUnknown gives an empty prefix, and a value not listed returns Nothing, which
		''' concatenates as empty.
		''' </summary>
		Private Function ExcelAggregateText(ByVal eAgg As ExportWriter.ExcelConsolidationFunctions) As String

			Select Case eAgg
				Case ExportWriter.ExcelConsolidationFunctions.xlAverage
					Return "Average of "

				Case ExportWriter.ExcelConsolidationFunctions.xlCount
					Return "Count of "

				Case ExportWriter.ExcelConsolidationFunctions.xlCountNums
					Return "Count of "

				Case ExportWriter.ExcelConsolidationFunctions.xlMax
					Return "Max of "

				Case ExportWriter.ExcelConsolidationFunctions.xlMin
					Return "Min of "

				Case ExportWriter.ExcelConsolidationFunctions.xlProduct
					Return "Product of "

				Case ExportWriter.ExcelConsolidationFunctions.xlStDev
					Return "Standard Deviation of "

				Case ExportWriter.ExcelConsolidationFunctions.xlStDevP
					Return "Standard Deviation(P) of "

				Case ExportWriter.ExcelConsolidationFunctions.xlSum
					Return "Sum of "

				Case ExportWriter.ExcelConsolidationFunctions.xlUnknown
					Return ""

				Case ExportWriter.ExcelConsolidationFunctions.xlVar
					Return "Variance of "

				Case ExportWriter.ExcelConsolidationFunctions.xlVarP
					Return "Variance(P) of "

			End Select

		End Function

		''' <summary>
		''' Writes column names into row 1; iMaxcols is passed the reader's FieldCount.
		''' </summary>
		Private Sub GetHeaderLine(ByVal oReader As SqlClient.SqlDataReader, ByVal oWorkSheet As Microsoft.Office.Interop.OWC.Worksheet, ByVal iMaxcols As Integer)

			Dim iCol As Integer

			With oReader
				For iCol = 0 To iMaxcols - 1
					oWorkSheet.Cells(1, iCol + 1) = CStr(oReader.GetName(iCol))
				Next
			End With

		End Sub

		Private Sub GetHeaderLine(ByVal oDataTable As DataTable, ByVal oWorkSheet As Microsoft.Office.Interop.OWC.Worksheet)

			Dim iCol As Integer
			Dim oColumn As DataColumn

			For Each oColumn In oDataTable.Columns
				iCol = iCol + 1
				' Columns are numbered from 1 by incrementing first, matching the data loops that
				' write to iCol + 1.
				oWorkSheet.Cells(1, iCol) = oColumn.ColumnName
			Next

		End Sub

		Private Sub GetHeaderLine(ByVal oADORecordset As ADODB.Recordset, ByVal oWorkSheet As Microsoft.Office.Interop.OWC.Worksheet, ByVal iMaxcols As Integer)

			Dim iCol As Integer

			With oADORecordset
				For iCol = 0 To iMaxcols - 1
					oWorkSheet.Cells(1, iCol + 1) = oADORecordset.Fields(iCol).Name
				Next
			End With

		End Sub

		Public Overrides ReadOnly Property ExportFormatName() As String
			Get
				Return "Excel"
			End Get
		End Property

		Public Overrides ReadOnly Property SupportsOptions() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property DefaultExtension() As String
			Get
				' The extension is reported for file naming, while the content itself comes from
				' the spreadsheet's HTML export.
				Return ".xls"
			End Get
		End Property

		Public Property OpenInExcel() As Boolean
			Get
				Return m_bOpenInExcel
			End Get
			Set(ByVal Value As Boolean)
				m_bOpenInExcel = Value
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

		Public Property CreatePivot() As Boolean
			Get
				Return m_bCreatePivot
			End Get
			Set(ByVal Value As Boolean)
				m_bCreatePivot = Value
			End Set
		End Property

		Public ReadOnly Property PivotRows() As ArrayList
			Get
				' Lazy creation lets callers add items without first assigning a list, and
				' CreatePivotTable iterates all four lists.
				If m_aRows Is Nothing Then m_aRows = New ArrayList
				Return m_aRows
			End Get
		End Property

		Public ReadOnly Property PivotColumns() As ArrayList
			Get
				If m_aColumns Is Nothing Then m_aColumns = New ArrayList
				Return m_aColumns
			End Get
		End Property

		Public ReadOnly Property PivotFilters() As ArrayList
			Get
				If m_aFilters Is Nothing Then m_aFilters = New ArrayList
				Return m_aFilters
			End Get
		End Property

		''' <summary>
		''' Items are strings of the form "FieldName,FunctionNumber" and are parsed in
		''' CreatePivotTable.
		''' </summary>
		Public ReadOnly Property PivotData() As ArrayList
			Get
				If m_aData Is Nothing Then m_aData = New ArrayList
				Return m_aData
			End Get
		End Property

	End Class

End Namespace
