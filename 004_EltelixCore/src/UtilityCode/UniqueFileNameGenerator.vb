Option Strict On

Imports System.Text
Imports System.IO

Namespace UtilityCode
 ''' <summary>
 ''' Builds names in the form prefix_tick_counter.ext, such as bb_123456_7.tmp, under the temp
 ''' folder, the given folder, or the current directory.
 ''' </summary>
 Public Module UniqueFileNameGenerator

    Private _lCounter As Long
    Private ReadOnly _counterLock As New Object

    Public Function UniqueFileName( _
                                Optional ByVal sPrefix As String = "bb", _
                                Optional ByVal sExtension As String = ".tmp", _
                                Optional ByVal sPathOtherThanTemp As String = "" _
                                    ) As String
        '::	Purpose   : generate unique names for a file based on the current tick count
        '*               Uses Environment.Tickcount (the number of milliseconds that have occurred since
        '*               the system was last started) along with a module-level counter
        '::	Description	: Recursive function that should return a unique filename


        Dim objDirInfo As DirectoryInfo

        Dim FileNameBuilder As New StringBuilder

        'Dont want to use the overwritten path, assume a temp file
        If Len(sPathOtherThanTemp) > 0 Then
            FileNameBuilder.Append(sPathOtherThanTemp)
        Else
            'Set base path to system appdata/temp. could be overridden however
            FileNameBuilder.Append(System.IO.Path.GetTempPath())
        End If

        'Extra check to make sure, some kind of path/directory is made available
        objDirInfo = New DirectoryInfo(FileNameBuilder.ToString)
        ' A path that does not exist falls back to the current directory, so the name never points
        ' into a missing folder.
        If objDirInfo.Exists = False Then
            FileNameBuilder = New StringBuilder(CurDir())
        End If

        'Check to see if the user incorrectly left out the trailing slash
        'make sure one is included if it isnt'
        If Not FileNameBuilder.ToString.EndsWith("\") Then
            FileNameBuilder.Append("\")
        End If

        ' The counter is incremented and used under one lock, so two calls in the same tick still
        ' get different counters.
        SyncLock _counterLock
            _lCounter = _lCounter + 1
            FileNameBuilder.Append(sPrefix & "_" & Environment.TickCount() & "_" & _lCounter)

            'Optional extension
            If Len(sExtension) > 0 Then
                ' An extension given without a dot gets one: "log" becomes ".log".
                If Not sExtension.StartsWith(".") Then
                    FileNameBuilder.Append(".")
                End If
                FileNameBuilder.Append(sExtension)
            End If
        End SyncLock


        ' The retry builds a new name because the counter has moved on; it recurses until no file
        ' of that name exists.
        If File.Exists(FileNameBuilder.ToString) Then
            'If File exists, recall the filename generator, 
            'preserving the original parameters passed
            Return UniqueFileName(sPrefix, sExtension, sPathOtherThanTemp)
        Else
            Return FileNameBuilder.ToString
        End If
    End Function
End Module
End Namespace
