' Collects file-system helpers for a Windows Forms application. They check that folder and file
' names are non-blank and free of disallowed characters, rewrite bad characters, list libraries
' and executables in a folder, find the program the shell associates with an extension, and
' resolve a mapped drive path to its network form through mpr.dll. ValidateFileName and
' ValidatePath run the length checks first, then character checks that combine a regular
' expression with explicit tests, then optional existence checks. Every validator reports failure
' by throwing a typed exception. When given a control, it moves focus to the control holding the
' bad value before rethrowing.
Imports System
Imports System.IO
Imports System.IO.Path
Imports System.text
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports Eltelix.Core.Exceptions
Imports Eltelix.Core.Exceptions.FileExceptions

Namespace UtilityCode
    Public Module FilesAndFolders

        ''' <summary>
        ''' Sizes the result buffer passed to FindExecutable; 260 characters is the classic Windows
        ''' path limit.
        ''' </summary>
        Private Const MAX_FILENAME_LEN As Int32 = 260
        ''' <summary>
        ''' Win32 status codes returned by WNetGetUniversalName that GetUNCPath handles by name; any
        ''' other non-zero code makes it return False.
        ''' </summary>
        Private Const NO_ERROR As Int32 = 0
        Private Const ERROR_MORE_DATA As Int32 = 234
        Private Const ERROR_NOT_CONNECTED As Int32 = 2250

        ''' <summary>
        ''' Selects which structure WNetGetUniversalName writes; only the remote-name level is used
        ''' here, and it fills REMOTE_NAME_INFO.
        ''' </summary>
        Private Enum INFO_LEVEL As Int32
            UNIVERSAL_NAME_INFO_LEVEL = 1      'WNetGetUniveralName
            REMOTE_NAME_INFO_LEVEL = 2           'WNetGetConnection2
        End Enum

        Private Declare Function FindExecutable_builder Lib "shell32.dll" _
                    Alias "FindExecutableA" (ByVal lpFile As String, _
                    ByVal lpDirectory As String, _
                    ByVal lpResult As System.Text.StringBuilder) As Int32

        Private Declare Function FindExecutable_string Lib "shell32.dll" _
                Alias "FindExecutableA" (ByVal lpFile As String, _
                ByVal lpDirectory As String, _
                ByVal lpResult As System.Text.StringBuilder) As Int32

        ''' <summary>
        ''' Layout written by WNetGetUniversalName at the remote-name level: three string pointers
        ''' into the same unmanaged buffer, so they must be read before that buffer is freed.
        ''' </summary>
        Private Structure REMOTE_NAME_INFO
            <MarshalAs(UnmanagedType.LPTStr)> Public lpUniversalName As String
            <MarshalAs(UnmanagedType.LPTStr)> Public lpConnectionName As String
            <MarshalAs(UnmanagedType.LPTStr)> Public lpRemainingPath As String
        End Structure

        Private Declare Auto Function WNetGetUniversalName Lib "mpr.dll" ( _
                                    <MarshalAs(UnmanagedType.LPTStr)> ByVal lpLocalPath As String, _
                                    ByVal dwInfoLevel As INFO_LEVEL, _
                                    ByVal lpBuffer As IntPtr, _
                                    ByRef lpBufferSize As Int32) As Int32

        ''' <summary>
        ''' Finds the program the shell associates with an extension. It creates an empty file with
        ''' that extension in the user's documents folder, asks FindExecutable for its handler, then
        ''' deletes the file if this call created it. A leading dot is optional: "txt" and ".txt"
        ''' both probe "ChkAssoc.txt". A blank extension or an empty documents path returns Nothing,
        ''' and any exception returns an empty string.
        ''' </summary>
        Public Function GetAssociatedEXE(ByVal sExt As String) As String
            Dim nRet As Int32
            Dim eXe As New StringBuilder(MAX_FILENAME_LEN)
            Dim bTempFile As Boolean
            Dim sFile As String
            Dim sEXEName As String
            Dim strDir As String

            Try
                'Cleanup extension
                sExt = Trim(sExt)

                'Don't process with a blank extension
                If Len(sExt) = 0 Then Exit Function

                sFile = "ChkAssoc" & IIf(sExt.StartsWith("."), "", ".") & sExt
                strDir = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                If Len(strDir) > 0 Then
                    sFile = IO.Path.Combine(strDir, sFile)

                    'Create temp file
                    If Not File.Exists(sFile) Then
                        Dim f As System.IO.FileStream = File.Create(sFile)

                        'Close and dispose the file now
                        f.Close()

                        'Make sure we delete it when done.
                        bTempFile = True
                    End If

                    ' FindExecutable looks up an existing file on disk, which is why the probe
                    ' file is created first; the handler path is read from the builder whatever
                    ' nRet holds.
                    nRet = FindExecutable_builder(sFile, "", eXe)
                    sEXEName = eXe.ToString

                    ' Only a file this call created is deleted; a ChkAssoc file that already
                    ' existed is left in place.
                    If bTempFile Then File.Delete(sFile)
                End If

            Catch ex As Exception
                sEXEName = ""
            End Try
            Return sEXEName
        End Function

        ''' <summary>
        ''' Returns full paths of the .dll files followed by the .exe files directly in the folder,
        ''' without descending into subfolders; a missing folder makes Directory.GetFiles throw.
        ''' </summary>
        Public Function GetDLLsAndExeNames(ByVal path As String) As String()

            ' first get all the dll files
            Dim dllFileNames() As String = Directory.GetFiles(path, "*.dll")
            ' then get all the exe files.
            Dim exeFileNames() As String = Directory.GetFiles(path, "*.exe")

            Dim toReturn As ArrayList = New ArrayList(dllFileNames.Length + exeFileNames.Length)

            With toReturn
                .AddRange(dllFileNames)
                .AddRange(exeFileNames)
            End With

            ' Passing the type to ToArray yields a String array rather than an Object array, so
            ' the CType cast succeeds.
            Return CType(toReturn.ToArray(GetType(String)), String())
        End Function

        ''' <summary>
        ''' True when the text has the shape of a drive-rooted or backslash-rooted path. Each
        ''' segment is ".", "..", or a name that contains none of \ / : * ? " | &lt; &gt; and
        ''' neither begins nor ends with a dot or space. At least one name must follow the root, so
        ''' "C:\" alone fails.
        ''' </summary>
        Private Function RegExValidPathName(ByVal sFil As String) As Boolean

            ' A UNC share given with a trailing backslash, such as "\\server\share\", becomes
            ' "\\server\share", because the pattern's last segment cannot be empty.
            If sFil.StartsWith("\\") AndAlso sFil.EndsWith("\") Then
                sFil = sFil.Remove(Len(sFil) - 1, 1)
            End If

            Dim validator As String = "^([a-zA-Z]:|\\)\\?(((\.)|(\.\.)|([^\\/:\*\?""\|<>\. ](([^\\/:\*\?""\|<>\. ])|([^\\/:\*\?""\|<>]*[^\\/:\*\?""\|<>\. ]))?))\\)*[^\\/:\*\?""\|<>\. ](([^\\/:\*\?""\|<>\. ])|([^\\/:\*\?""\|<>]*[^\\/:\*\?""\|<>\. ]))?$"
            If Regex.IsMatch(sFil, validator, RegexOptions.IgnoreCase) = True Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Accepts a single file name built from characters other than control characters and \ ? *
        ''' : " ; | /. The lookahead rejects reserved device names, with or without an extension,
        ''' and any name starting with a dot. It must match the whole name, so "con.txt" fails while
        ''' "console.txt" passes.
        ''' </summary>
        Private Function RegExValidFileName(ByVal sFil As String) As Boolean
            Dim validator As String = "^(?!^(PRN|AUX|CLOCK\$|NUL|CON|COM\d|LPT\d|\..*)(\..+)?$)[^\x00-\x1f\\?*:\"";|/]+$"
            If Regex.IsMatch(sFil, validator, RegexOptions.IgnoreCase) = True Then
                Return True
            Else
                Return False
            End If

        End Function


        ''' <summary>
        ''' Returns True when the path is not acceptable. A three-character path such as "C:\" skips
        ''' the regex, because the regex needs a folder name after the root. The local folder
        ''' separator counts as a backslash, so a local path under Mono ("/tmp/gui") is checked as
        ''' "\tmp\gui".
        ''' </summary>
        Public Function IllegalCharsInPathName(ByVal sPathName As String) As Boolean

            Dim bIllegal As Boolean

            sPathName = Replace(sPathName, DirectorySeparatorChar, "\")

            If Len(sPathName) <> 3 Then
                bIllegal = Not RegExValidPathName(sPathName)
            End If


            ' The explicit tests catch cases the pattern does not reject on its own or that the
            ' three-character skip lets through, such as "C:?".
            If Not bIllegal Then
                If InStr(sPathName, "?", CompareMethod.Text) > 0 Then
                    bIllegal = True
                ElseIf InStr(sPathName, "*", CompareMethod.Text) > 0 Then
                    bIllegal = True
                ElseIf InStr(sPathName, "/", CompareMethod.Text) > 0 Then
                    bIllegal = True
                ElseIf sPathName.EndsWith(":") Then
                    bIllegal = True
                ElseIf Len(sPathName) >= 3 AndAlso sPathName.Substring(1, 1) = ":" AndAlso sPathName.Substring(1, 2) <> ":\" Then
                    bIllegal = True
                ElseIf InStr(sPathName, "\\") > 1 OrElse sPathName.EndsWith("\\") Then
                    bIllegal = True
                ElseIf InStr(sPathName, "::") > 1 OrElse sPathName.EndsWith("::") Then
                    bIllegal = True
                ElseIf sPathName.StartsWith("(") Then
                    bIllegal = True
                End If
            End If
            Return bIllegal

        End Function


        ''' <summary>
        ''' True when the name fails RegExValidFileName or contains a slash, backslash, colon,
        ''' leading dot or leading parenthesis; of these, only the parenthesis test adds a rule the
        ''' pattern does not already enforce.
        ''' </summary>
        Public Function IllegalCharsInFileName(ByVal sFileName As String) As Boolean

            Dim bIllegal As Boolean

            bIllegal = Not (RegExValidFileName(sFileName))

            If bIllegal = False Then
                If InStr(sFileName, "/", CompareMethod.Text) > 0 Then
                    bIllegal = True
                ElseIf InStr(sFileName, "\", CompareMethod.Text) > 0 Then
                    bIllegal = True
                ElseIf InStr(sFileName, ":", CompareMethod.Text) > 0 Then
                    bIllegal = True
                ElseIf sFileName.StartsWith(".") Then
                    bIllegal = True
                ElseIf sFileName.StartsWith("(") Then
                    bIllegal = True
                End If
            End If
            Return bIllegal

        End Function


        ''' <summary>
        ''' Replaces each character of Path.InvalidPathChars, and also ? * / : \, with an
        ''' underscore, so "a/b:c.txt" becomes "a_b_c.txt"; all other text, reserved device names
        ''' included, passes through unchanged.
        ''' </summary>
        Public Function FixFileName(ByVal sFileName As String) As String

            Dim c As Char

            For Each c In System.IO.Path.InvalidPathChars
                sFileName = Replace(sFileName, c, "_")
            Next
            sFileName = Replace(sFileName, "?", "_")
            sFileName = Replace(sFileName, "*", "_")
            sFileName = Replace(sFileName, "/", "_")
            sFileName = Replace(sFileName, ":", "_")
            sFileName = Replace(sFileName, "\", "_")
            Return sFileName

        End Function


        ''' <summary>
        ''' Throws FileInvalidLengthException when the name is Nothing, empty or only whitespace
        ''' (Len of Nothing is 0), using the given message or a default when that is empty.
        ''' </summary>
        Public Sub ValidateFileNameLength(ByVal sFileName As String, Optional ByVal sErrorMessage As String = "")

            Dim sMsg As String
            sMsg = sErrorMessage
            If Len(sMsg) = 0 Then
                sMsg = "Please select a valid file"
            End If
            If Len(sFileName) <= 0 Then
                Throw New FileInvalidLengthException(sMsg)
            Else
                If Len(sFileName.Trim) = 0 Then
                    Throw New FileInvalidLengthException(sMsg)
                End If
            End If

        End Sub
        ''' <summary>
        ''' Same rule as ValidateFileNameLength applied to folder names, throwing
        ''' FolderInvalidLengthException instead.
        ''' </summary>
        Public Sub ValidateFolderNameLength(ByVal sFolderName As String, Optional ByVal sErrorMessage As String = "")

            Dim sMsg As String

            sMsg = sErrorMessage
            If Len(sMsg) = 0 Then
                sMsg = "Please select a valid folder"
            End If
            If Len(sFolderName) <= 0 Then
                Throw New FolderInvalidLengthException(sMsg)
            Else
                If Len(sFolderName.Trim) = 0 Then
                    Throw New FolderInvalidLengthException(sMsg)
                End If
            End If

        End Sub
        ''' <summary>
        ''' Validates a folder and file name pair in a fixed order: folder length, folder
        ''' characters, optional folder existence, file length, file characters, then optional
        ''' existence of the combined path. The first failed check throws, and the outer handler
        ''' focuses the control for the stage that failed before rethrowing the same exception.
        ''' </summary>
        Public Sub ValidateFileName(ByVal sFileName As String, ByVal sPath As String, _
                Optional ByVal bFileMustExist As Boolean = False, Optional ByVal bFolderMustExist As Boolean = True, _
                Optional ByVal oPathControl As System.Windows.Forms.Control = Nothing, Optional ByVal oFileNameControl As System.Windows.Forms.Control = Nothing)

            ' Holds the control to focus on failure: the path control until the folder checks
            ' pass, then the file control.
            Dim oControl As System.Windows.Forms.Control

            Try
                oControl = oPathControl
                ValidateFolderNameLength(sPath)
                If IllegalCharsInPathName(sPath) Then
                    Throw New FolderIllegalCharactersException("The path """ & sPath & """ contains illegal characters.")
                End If
                If bFolderMustExist Then
                    Try
                        Dim DirExist As New System.IO.DirectoryInfo(sPath)
                        If Not DirExist.Exists Then
                            SetFocus(oFileNameControl)
                            Throw New FolderDoesNotExistException("The folder """ & sPath & """ does not exist.")
                        End If
                    Catch ex As FolderDoesNotExistException
                        Throw
                    Catch ex As Exception
                        Throw New FolderIllegalCharactersException("The folder """ & sPath & """ is invalid.")
                    End Try
                End If
                oControl = oFileNameControl
                ValidateFileNameLength(sFileName)
                If IllegalCharsInFileName(sFileName) Then
                    Throw New FileIllegalCharactersException("The file """ & sFileName & """ contains illegal characters.")
                End If
                If bFileMustExist Then
                    Dim sFil As String
                    ' Existence is checked for the folder and name joined together, not for the
                    ' bare name.
                    sFil = System.IO.Path.Combine(sPath, sFileName)
                    Dim FileExist As New System.IO.FileInfo(sFil)
                    If Not FileExist.Exists Then
                        Throw New FileDoesNotExistException("The file """ & sFil & """ does not exist.")
                    End If
                End If
            Catch ex As Exception
                SetFocus(oControl)
                Throw
            End Try

        End Sub
        ''' <summary>
        ''' Splits a full path into folder and file name and passes them to the other overload
        ''' without a path control, so any error focuses the file control. Unlike that overload, the
        ''' file must exist by default. Example: "C:\data\a.txt" gives file "a.txt"; the
        ''' 13-character full path minus 5 gives "C:\data\", trimmed to "C:\data".
        ''' </summary>
        Public Sub ValidateFileName(ByVal sFileNameAndPath As String, _
              Optional ByVal bFileMustExist As Boolean = True, Optional ByVal bFolderMustExist As Boolean = True, _
              Optional ByVal oFileNameControl As System.Windows.Forms.Control = Nothing)

            Dim sPath As String
            Dim sFilename As String

            Try
                sFilename = System.IO.Path.GetFileName(sFileNameAndPath)
                ' GetFullPath resolves a relative input against the current directory before the
                ' file name's length is cut off the end.
                sPath = Left(IO.Path.GetFullPath(sFileNameAndPath), Len(IO.Path.GetFullPath(sFileNameAndPath)) - Len(sFilename))
                If Len(sPath) > 0 Then
                    If sPath.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                        sPath = sPath.TrimEnd(System.IO.Path.DirectorySeparatorChar)
                    End If
                End If
                ValidateFileName(sFilename, sPath, bFileMustExist, bFolderMustExist, , oFileNameControl)
            Catch ex As Exception
                SetFocus(oFileNameControl)
                Throw
            End Try


        End Sub
        ''' <summary>
        ''' Checks that a folder path is non-blank, free of illegal characters and, by default,
        ''' present on disk; sErrorMessage is used only for the blank-path case.
        ''' </summary>
        Public Sub ValidatePath(ByVal sPath As String, _
            Optional ByVal bMustExist As Boolean = True, _
            Optional ByVal oPathControl As System.Windows.Forms.Control = Nothing, _
            Optional ByVal sErrorMessage As String = "Specify a valid path")

            Try
                ValidateFolderNameLength(sPath, sErrorMessage)
                If IllegalCharsInPathName(sPath) Then
                    SetFocus(oPathControl)
                    Throw New FolderIllegalCharactersException("The path """ & sPath & """ contains illegal characters.")
                End If
                If bMustExist Then
                    If Not System.IO.Directory.Exists(sPath) Then
                        SetFocus(oPathControl)
                        Throw New FolderDoesNotExistException("The folder """ & sPath & """ does not exist.")
                    End If
                End If
            Catch ex As Exception
                SetFocus(oPathControl)
                Throw
            End Try

        End Sub
        ''' <summary>
        ''' Focuses the control when one is given and swallows any error, so a focus failure cannot
        ''' replace the validation exception being rethrown.
        ''' </summary>
        Private Sub SetFocus(ByVal oControl As System.Windows.Forms.Control)
            Try
                If Not oControl Is Nothing Then
                    oControl.Focus()
                End If
            Catch ex As Exception
                'ignoring any error.

            End Try
        End Sub


        ''' <summary>
        ''' Handles only a path that starts with a drive letter and colon and names an existing
        ''' folder. It asks WNetGetUniversalName for the network form and returns it through the
        ''' ByRef arguments. A local, unmapped drive gives ERROR_NOT_CONNECTED, and the path comes
        ''' back unchanged as UniversalName with True. Paths without a drive letter, missing folders
        ''' and other error codes return False.
        ''' </summary>
        Public Function GetUNCPath(ByVal Path As String, ByRef UniversalName As String, ByRef ConnectionName As String, ByRef RemainingPath As String) As Boolean

            Dim rStruct As REMOTE_NAME_INFO
            Dim retval As Int32
            Dim bufferSize As Int32
            Dim nTries As Int32 = 0
            Dim netPath As IntPtr

            bufferSize = 1024

            ' The Text comparison makes the letter test case-insensitive, so "c:\data" qualifies.
            If Len(Path) > 1 AndAlso InStr(1, "ABCDEFGHIJKLMNOPQRSTUVWXYZ", Path.Substring(0, 1), CompareMethod.Text) > 0 AndAlso Path.Substring(1, 1).Equals(":") Then
                If Directory.Exists(Path) Then
                    Try
                        UniversalName = ""
                        ConnectionName = ""
                        RemainingPath = ""

                        netPath = Marshal.AllocHGlobal(bufferSize)

                        ' bufferSize is passed ByRef; when the buffer is too small the API writes
                        ' the required size into it, and the retry below allocates that size.
                        retval = WNetGetUniversalName(Path, INFO_LEVEL.REMOTE_NAME_INFO_LEVEL, netPath, bufferSize)

                        While True
                            Select Case retval
                                Case NO_ERROR
                                    rStruct = DirectCast(Marshal.PtrToStructure(netPath, GetType(REMOTE_NAME_INFO)), REMOTE_NAME_INFO)
                                    UniversalName = rStruct.lpUniversalName
                                    ConnectionName = rStruct.lpConnectionName
                                    RemainingPath = rStruct.lpRemainingPath
                                    Return True

                                ' Each too-small result frees the buffer and allocates one of the
                                ' reported size; after the first call up to four retries are made
                                ' before returning False.
                                Case ERROR_MORE_DATA
                                    If nTries > 3 Then
                                        Return False
                                    End If
                                    nTries += 1
                                    Marshal.FreeHGlobal(netPath)
                                    netPath = Nothing
                                    netPath = Marshal.AllocHGlobal(bufferSize)

                                    retval = WNetGetUniversalName(Path, INFO_LEVEL.REMOTE_NAME_INFO_LEVEL, netPath, bufferSize)
                                Case ERROR_NOT_CONNECTED
                                    UniversalName = Path

                                    Return True
                                Case Else
                                    Return False
                            End Select
                        End While
                    Finally
                        ' Frees whichever buffer is current on every exit, including the Return
                        ' statements inside the loop.
                        If Not netPath.Equals(IntPtr.Zero) Then
                            Marshal.FreeHGlobal(netPath)
                            netPath = Nothing
                        End If
                    End Try
                End If
            End If
        End Function
    End Module
End Namespace
