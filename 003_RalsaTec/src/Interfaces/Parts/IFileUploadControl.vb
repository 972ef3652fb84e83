' File upload control. Flags choose which name and description fields are shown and which are
' required, and the Set methods configure styles, captions and field values. The read-only
' properties expose the chosen file, including its bytes in Contents.
Imports System
Imports System.Collections.Generic

Namespace Interfaces.Parts
Public Interface IFileUploadControl

   Property ShowName() As Boolean
   Property ShowDescription() As Boolean
   Property RequireName() As Boolean
   Property RequireDescription() As Boolean

   ''' <summary>
   ''' MaxFileSize and FileSize are Int32, so neither can exceed 2,147,483,647.
   ''' </summary>
   Property MaxFileSize() As Integer

   Property ValidationGroup() As String

   Property ClientOnChangeFunction() As String

   ''' <summary>
   ''' Allowed extensions are a List, while allowed MIME types are a single String.
   ''' </summary>
   Property AllowedFileExtensions() As List(Of String)
   Property AllowedMimeTypes() As String

   Sub SetStyle(ByVal CaptionStyle As String, ByVal TextStyle As String)
   Sub SetCaptions(ByVal NameText As String, ByVal FileText As String)
   Sub SetControls(ByVal Name As String, ByVal Desc As String)

   Sub SetupUpdateMode(ByVal ForUpdate As Boolean)

   Sub GetFileDetails()

   Sub ClearControls()

   ReadOnly Property Dirty() As Boolean
   ReadOnly Property ContentType() As String
   ReadOnly Property FileName() As String
   ReadOnly Property FilePath() As String
   ReadOnly Property Description() As String
   ReadOnly Property Name() As String
   ReadOnly Property FileSize() As Integer
   ReadOnly Property Contents() As Byte()

End Interface
End Namespace
