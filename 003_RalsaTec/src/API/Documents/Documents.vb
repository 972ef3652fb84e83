Namespace API.Documents

    ''' <summary>
    ''' FileSizeBytes is an Integer, so sizes above Int32.MaxValue (about 2 GB) cannot be expressed.
    ''' </summary>
    Public Class DocumentInfo

        Public DocumentId As Integer
        Public LibraryId As Integer
        Public Filename As String
        Public FileSizeBytes As Integer
        Public ContentMimeType As String
        Public FileContents As Byte()
        Public Approved As Boolean
        Public Description As String
        Public DocumentName As String
        Public DocumentDate As DateTime

    End Class

    Public Class DocumentLibraryInfo

        Public LibraryId As Integer
        Public LibraryName As String
        Public Description As String
        Public MaxSizeBytes As Integer
        Public RequiresApproval As Boolean
        ''' <summary>
        ''' Not created here; it starts as Nothing until assigned.
        ''' </summary>
        Public FileTypes As System.Collections.Generic.Dictionary(Of String, String)
        Public RestrictFileTypes As Boolean

    End Class

    ''' <summary>
    ''' Methods ending in Direct take a LibraryId; their counterparts take a DocumentPartId instead.
    ''' </summary>
    Public MustInherit Class Documents

        ''' <summary>
        ''' Adds a document to a library
        ''' </summary>
        ''' <returns>DocumentId</returns>
        Public MustOverride Function AddDocument(ByVal Args As API.Documents.DocumentInfo) As Integer

        ''' <summary>
        ''' Sets the title of the document and whether or not its approved.
        ''' </summary>
        Public MustOverride Function UpdateDocument(ByVal Args As API.Documents.DocumentInfo) As Integer

        ''' <summary>
        ''' Gets the storage limit for a document.
        ''' </summary>
        ''' <param name="DocumentPartId">Document Part ID</param>
        ''' <returns>DocumentLibraryInfo</returns>
        Public MustOverride Function GetDocumentLibraryInfo(ByVal DocumentPartId As Integer) As API.Documents.DocumentLibraryInfo

        ''' <summary>
        ''' Gets the storage limit for a document.
        ''' </summary>
        ''' <returns>DocumentLibraryInfo</returns>
        Public MustOverride Function GetDocumentLibraryInfoDirect(ByVal LibraryId As Integer) As API.Documents.DocumentLibraryInfo

        ''' <summary>
        ''' Same signature as Navigation.GetDocumentURL.
        ''' </summary>
        Public MustOverride Function GetDocumentURL(ByVal DocumentId As Integer) As String


        Public MustOverride Function GetLibaryDocuments(ByVal DocumentPartId As Integer) As System.Collections.Generic.List(Of API.Documents.DocumentInfo)

        Public MustOverride Function GetLibaryDocumentsDirect(ByVal LibraryId As Integer) As System.Collections.Generic.List(Of API.Documents.DocumentInfo)

        Public MustOverride Function GetDocumentInfo(ByVal DocumentId As Integer) As API.Documents.DocumentInfo


        Public MustOverride Sub DeleteDocument(ByVal DocumentId As Integer)

    End Class

End Namespace
