Namespace Export

    ''' <summary>
    ''' The constructor picks exactly one implementor for the format; an unknown format raises an
    ''' exception.
    ''' </summary>
    Public Class ExportWriter
        ''' <summary>
        ''' Pairs a display name with a consolidation function, and ToString returns that name, so
        ''' any list that shows these items shows the name. The parameterless constructor leaves
        ''' Name as Nothing and FunctionID as xlSum.
        ''' </summary>
        Class ExcelConsolidationAggregate
            ''' <summary>
            ''' Starts as xlSum, and only the parameterless constructor keeps that value.
            ''' </summary>
            Private mlFunctionID As ExcelConsolidationFunctions = ExcelConsolidationFunctions.xlSum
            Private msName As String

            Public Sub New()

            End Sub

            Public Sub New(ByVal Name As String, ByVal FunctionID As ExcelConsolidationFunctions)
                msName = Name
                mlFunctionID = FunctionID
            End Sub

            Public Overrides Function ToString() As String
                Return msName
            End Function

            ReadOnly Property Name() As String
                Get
                    Return msName
                End Get
            End Property
            ReadOnly Property FunctionID() As ExcelConsolidationFunctions
                Get
                    Return mlFunctionID
                End Get
            End Property
        End Class

        Public Enum ExcelConsolidationFunctions As Integer
            xlAverage = -4106
            xlCount = -4112
            xlCountNums = -4113
            xlMax = -4136
            xlMin = -4139
            xlProduct = -4149
            xlStDev = -4155
            xlStDevP = -4156
            xlSum = -4157
            xlUnknown = 1000
            xlVar = -4164
            xlVarP = -4165
        End Enum

        ''' <summary>
        ''' Builds a new list on each call, in display order. It holds only six of the functions in
        ''' the enum.
        ''' </summary>
        Public Shared Function ExcelConsolidationFunctionArray() As ArrayList
            ' The ArrayList is untyped, so callers must cast each item back to
            ' ExcelConsolidationAggregate before they read Name or FunctionID.
            Dim cFunc As New ArrayList

            cFunc.Add(New ExcelConsolidationAggregate("Average", ExcelConsolidationFunctions.xlAverage))
            cFunc.Add(New ExcelConsolidationAggregate("Count", ExcelConsolidationFunctions.xlCount))
            cFunc.Add(New ExcelConsolidationAggregate("Min", ExcelConsolidationFunctions.xlMin))
            cFunc.Add(New ExcelConsolidationAggregate("Max", ExcelConsolidationFunctions.xlMax))
            cFunc.Add(New ExcelConsolidationAggregate("Product", ExcelConsolidationFunctions.xlProduct))
            cFunc.Add(New ExcelConsolidationAggregate("Sum", ExcelConsolidationFunctions.xlSum))

            Return cFunc
        End Function

        ''' <summary>
        ''' Returns Nothing for functions missing from ExcelConsolidationFunctionArray, such as
        ''' xlStDev or xlUnknown.
        ''' </summary>
        Public Shared Function AggregateText(ByVal FunctionID As ExcelConsolidationFunctions) As String
            ' Rebuilds the six-item list on every call and scans it in order, and the first entry
            ' whose FunctionID matches wins. For example, xlMin skips Average and Count and
            ' matches the third entry, giving "Min".
            Dim cFunc As ArrayList = ExcelConsolidationFunctionArray()
            Dim oConsolidationFunction As ExcelConsolidationAggregate
            ' Stays Nothing unless a match is found, which is how unlisted functions come back as
            ' Nothing.
            Dim sReturn As String

            For Each oConsolidationFunction In cFunc
                If oConsolidationFunction.FunctionID = FunctionID Then
                    sReturn = oConsolidationFunction.Name
                    Exit For
                End If
            Next

            Return sReturn
        End Function

        ''' <summary>
        ''' Set once by the constructor and read back only through ExportFormat.
        ''' </summary>
        Private m_iExportformat As ExportFormats
        ''' <summary>
        ''' Set once by the constructor and never replaced, so ToString and FormatImplementor always
        ''' refer to the same object.
        ''' </summary>
        Private m_oImplementor As ExportImplementorBase
        ''' <summary>
        ''' The default is UTF-16 (Encoding.Unicode). Only the reader path of the delimited export
        ''' uses it.
        ''' </summary>
        Private mEncoding As System.Text.Encoding = System.Text.Encoding.Unicode

        ''' <summary>
        ''' Delegates to the implementor, so the text is whatever name the chosen format reports
        ''' rather than the enum member's name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return m_oImplementor.ExportFormatName
        End Function

        ''' <summary>
        ''' Each implementor is given Me, which lets it read this writer's settings, such as
        ''' Encoding, back later.
        ''' </summary>
        Public Sub New(ByVal eExportFormat As ExportFormats)
            m_iExportformat = eExportFormat

            Select Case m_iExportformat
                Case ExportFormats.CharacterDelimited
                    m_oImplementor = New ExportImplementor_CharacterDelimited(Me)

                Case ExportFormats.XML
                    m_oImplementor = New ExportImplementor_XML(Me)

                Case ExportFormats.XML_TextWriter
                    m_oImplementor = New ExportImplementor_XMLTextWriter(Me)

                Case ExportFormats.Excel
                    m_oImplementor = New ExportImplementor_Excel(Me)

                ' Any format value not listed above throws, so a constructed writer always has an
                ' implementor.
                Case Else
                    Throw New Exception("Export format not handled in Exportwriter constructor")

            End Select
        End Sub

        ''' <summary>
        ''' The implementor is created before mEncoding is set. This still works because it reads
        ''' Parent.Encoding only when it exports.
        ''' </summary>
        Public Sub New(ByVal eExportFormat As ExportFormats, ByVal encoding As System.Text.Encoding)
            ' The call to Me.New must come first, and it runs the format selection. Only after it
            ' returns does the given encoding replace the Unicode default. Passing Nothing stores
            ' Nothing.
            Me.New(eExportFormat)
            mEncoding = encoding
        End Sub
        ReadOnly Property ExportFormat() As ExportFormats
            Get
                Return m_iExportformat
            End Get
        End Property

        ReadOnly Property FormatImplementor() As ExportImplementorBase
            Get
                Return m_oImplementor
            End Get
        End Property
        ''' <summary>
        ''' There is no setter, so the encoding fixed at construction holds for the writer's whole
        ''' life.
        ''' </summary>
        Public ReadOnly Property Encoding() As System.Text.Encoding
            Get
                Return mEncoding
            End Get
        End Property

    End Class
End Namespace
