Imports LuminateOnlineREPlugin.PluginUpdateService


Namespace LuminateOnlineREPlugin
    ''' <summary>
    ''' Checks whether a newer plug-in package is offered, downloads its zip into a fresh folder
    ''' beside this assembly and extracts it there, reporting progress and the outcome through the
    ''' IProgress events.
    ''' </summary>
    Public Class VersionManager
        Implements IProgress

        ''' <summary>
        ''' Endpoint from application settings, used when the registry holds no URL override.
        ''' </summary>
        Private ReadOnly defaultPluginUpdateServiceURL As String
        Private ReadOnly SDLK1 As String
        Private _sc As Eltelix.PIA.RE7.BBInterfaces.IBBSessionContext
        ''' <summary>
        ''' Compared with the version in the service reply to decide whether an update is newer.
        ''' </summary>
        Private _installedVersion As Version
        ''' <summary>
        ''' Assigned only by a successful GetLatestVersion call; the URL and version used by the
        ''' download helpers come from it.
        ''' </summary>
        Private _latestVersion As VersionInformation
        Private _updateService As UpdateService
        ''' <summary>
        ''' Random segment set on each DownloadUpdate, so each attempt gets its own versions folder.
        ''' </summary>
        Private _uniquePath As String
        Private _currentStatus As String

        ''' <summary>
        ''' Registry key path under LocalMachine from which RegValue reads the per-machine overrides
        ''' named below.
        ''' </summary>
        Private Const regDir As String = "Software\Eltelix\Raisers Edge\7.0"
        Private Const provisioningUrlKey As String = "ProvisioningUrl"
        Private Const loPluginPreventUpdateKey As String = "LOPluginPreventUpdate"
        Private Const loPluginAlwaysUpdateKey As String = "LOPluginAlwaysUpdate"
        Private Const loPluginUrlKey As String = "LOPluginUrl"

        Public Sub New(ByVal sc As Eltelix.PIA.RE7.BBInterfaces.IBBSessionContext)
            Me.defaultPluginUpdateServiceURL = My.Settings.LuminateOnlineREPlugin_PluginUpdateService_UpdateService
            Dim sdlkk As String = VbTypeName("System.DateTime")
            Me.SDLK1 = sdlkk & StrReverse("laireS")
            _sc = sc
            _installedVersion = (New PluginLoader()).GetLatestVersionInstalled()
            _updateService = New UpdateService()
            ' A non-blank LOPluginUrl registry value takes precedence over the settings default.
            If Not String.IsNullOrWhiteSpace(PluginUpdateServiceURL()) Then
                _updateService.Url = PluginUpdateServiceURL()
            Else
                _updateService.Url = defaultPluginUpdateServiceURL
            End If
            ' Only assigned here; CurrentStatus returns it.
            _currentStatus = "Checking for plug-in updates..."
        End Sub

        ''' <summary>
        ''' Assigned by DoDownload, together with _downloadVersion, for the version being fetched.
        ''' </summary>
        Private _downloadDir As String
        Private _downloadVersion As String

        Private _bytesReceived As Long
        Private _bytesTotalToReceive As Long
        Private _percentageReceived As Double

        Public Event StatusChange As IProgress.StatusChangeEventHandler Implements IProgress.StatusChange
        Public Event StatusComplete As IProgress.StatusCompleteEventHandler Implements IProgress.StatusComplete

        ''' <summary>
        ''' Runs the whole update: it asks the service only when updates are allowed, installs when
        ''' the reply qualifies, and always ends by raising StatusComplete exactly once, with True
        ''' on success or with an error text (empty when no update was needed) otherwise.
        ''' </summary>
        Friend Sub DownloadUpdate()
            Dim success As Boolean
            Dim err As String = ""
            ' When this is False, _latestVersion keeps its existing value (Nothing on a new
            ' instance), so nothing is installed and the final failure event carries an empty
            ' message.
            If CheckIfNewerVersionExists() Then
                Try
                    ' A service error only sets err; _latestVersion stays Nothing, so the install
                    ' block is skipped.
                    _latestVersion = _updateService.GetLatestVersion(PluginName.LuminateOnline)
                Catch ex As Exception
                    err = "There was a problem checking for an update to the Luminate Online integration. If this continues, please contact support. " & vbCrLf & vbCrLf & ex.Message
                End Try
            End If

            If _latestVersion IsNot Nothing Then
                Dim newVerString = _latestVersion.Version
                ' Must be set before DoDownload and UnZipPackage, because every path helper builds
                ' its folder name from it.
                _uniquePath = IO.Path.GetRandomFileName
                ' AndAlso binds tighter than OrElse, so this reads (newer AND web services new
                ' enough) OR always-update flag. Example: installed 1.2 with offered 1.3 but the
                ' web services too old installs only when LOPluginAlwaysUpdate is set.
                If (_installedVersion < New Version(newVerString)) AndAlso WebServiceMeetsRequiredVersion(New Version(_latestVersion.RequiredWebServicesVersion)) OrElse AlwaysFlagNewerVersionAvailable() Then

                    Try
                        RaiseEvent StatusChange("Downloading update...")

                        DoDownload(newVerString)

                        RaiseEvent StatusChange("Installing update...")

                        ' Extracts into the same folder that holds the downloaded zip,
                        ' versions\<ver>_<random>.
                        UnZipPackage(GetDownloadFileName(newVerString), GetDownloadDirectoryName(newVerString, True, True))

                        success = True

                        ' Because success is now True, the failure event at the end is not raised.
                        RaiseEvent StatusComplete("", success)

                    Catch ex As UnauthorizedAccessException
                        ' Download and extraction write under the assembly's folder, which can
                        ' need elevated rights.
                        err = "An update is available for Luminate Online Integration, but requires Administrator rights to install. Please run The Raiser's Edge as a Windows Administrator to install the update."
                    Catch ex As Exception
                        err = "There was a problem checking for an update to the Luminate Online integration. If this continues, please contact support. " & vbCrLf & vbCrLf & ex.Message
                    End Try

                End If
            End If

            ' One exit covers a blocked check, no newer version, and every caught error.
            If Not success Then RaiseEvent StatusComplete(err, False)
        End Sub

        Private Sub StartProcess() Implements IProgress.StartProcess
            ' IProgress entry point; the work runs synchronously on the caller's thread.
            Me.DownloadUpdate()
        End Sub

        Friend Function CheckIfNewerVersionExists() As Boolean
            ' Updates are checked only when the session is not hosted and no prevent flag is set
            ' in the registry.
            Return (Not IsHosted AndAlso CheckForNewerVersions())
        End Function

        Private ReadOnly Property IsHosted() As Boolean
            Get
                ' Reads the hosting option from the session context and converts it with CBool.
                Return CBool(_sc(Eltelix.PIA.RE7.BBInterfaces.EBBEnvironmentOptions.eo_BBHosting))
            End Get
        End Property

        ''' <summary>
        ''' Returns the value as text, or an empty string or Nothing when the key or value is
        ''' missing; sError receives the exception message, or a fixed message when nothing was
        ''' found. The callers here ignore sError.
        ''' </summary>
        Private Function RegValue(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef sError As String = "") As String
            Dim cBASE As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
            Dim cKey As Microsoft.Win32.RegistryKey
            Dim sValue As String

            ' Any hive not listed keeps the LocalMachine default.
            Select Case Hive
                Case Microsoft.Win32.RegistryHive.ClassesRoot
                    cBASE = Microsoft.Win32.Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig
                    cBASE = Microsoft.Win32.Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser
                    cBASE = Microsoft.Win32.Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.LocalMachine
                    cBASE = Microsoft.Win32.Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData
                    cBASE = Microsoft.Win32.Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users
                    cBASE = Microsoft.Win32.Registry.Users
            End Select

            sValue = ""

            Try
                ' OpenSubKey opens read-only and returns Nothing when the key does not exist.
                cKey = cBASE.OpenSubKey(Key)

                If Not cKey Is Nothing Then
                    ' CStr of a missing value gives Nothing; callers treat that like an empty
                    ' string through Len or IsNullOrWhiteSpace.
                    sValue = CStr(cKey.GetValue(ValueName))
                End If

            Catch ex As Exception
                sError = ex.Message

            Finally

                If Not cKey Is Nothing Then cKey.Close()
                If String.IsNullOrWhiteSpace(sError) AndAlso String.IsNullOrWhiteSpace(sValue) Then
                    sError = "No value found for requested registry key."
                End If

            End Try

            Return (sValue)
        End Function

        Private Function CheckForNewerVersions() As Boolean
            ' Any non-empty value blocks updates. Example: LOPluginPreventUpdate = "0" has length
            ' 1, so this returns False.
            Return Len(RegValue(Microsoft.Win32.RegistryHive.LocalMachine, regDir, loPluginPreventUpdateKey)) = 0
        End Function

        Private Function AlwaysFlagNewerVersionAvailable() As Boolean
            ' Any non-empty value forces installation of whatever the service offers, even an
            ' older or equal version.
            Return Len(RegValue(Microsoft.Win32.RegistryHive.LocalMachine, regDir, loPluginAlwaysUpdateKey)) <> 0
        End Function

        Private Function PluginUpdateServiceURL() As String
            Return RegValue(Microsoft.Win32.RegistryHive.LocalMachine, regDir, loPluginUrlKey)
        End Function

        ''' <summary>
        ''' True only when the web services report a version at least equal to ver; a missing
        ''' extension, an unreachable service, a Nothing version or any exception gives False.
        ''' </summary>
        Private Function WebServiceMeetsRequiredVersion(ByVal ver As Version) As Boolean
            Dim extension As String = GetWebServicesExtension()
            If Not String.IsNullOrWhiteSpace(extension) Then
                ' The settings URL's {0} placeholder receives the suffix from GetEnvironment ("",
                ' "-test" or "-dev"), and the extension is appended after the formatted text.
                Dim webServiceURL As String = String.Format(My.Settings.WebServicesVersionUrl, GetEnvironment()) & extension
                Try
                    Dim wsInstalledVersion = GetWebServiceVersion(webServiceURL)
                    If wsInstalledVersion IsNot Nothing Then
                        Return (wsInstalledVersion >= ver)
                    End If
                Catch ex As Exception
                    ' Also catches the AggregateException that Wait throws when the version
                    ' request faults.
                    Return False
                End Try

                Return False
            Else
                Return False
            End If
        End Function

        Public Shared Function GetWebServiceVersion(ByVal url As String) As Version
            Dim versionTask = Eltelix.WebServices.Adapter.RE.LO.Shared.GeneralInfo.GetWebServiceVersionAsync(url)
            ' Blocks the calling thread until the request finishes; a faulted task makes Wait
            ' throw.
            versionTask.Wait()
            Return versionTask.Result
        End Function

        Private Function GetWebServicesExtension() As String
            Dim strResult As String = String.Empty
            ' Text-stream reader for the host application's database; the session context must be
            ' passed to Init before any stream is opened.
            Dim cts = New Eltelix.PIA.RE7.REAPI.CDBTextStreams
            Dim cts_CDBTextStream As Eltelix.PIA.RE7.REAPI.CDBTextStream = Nothing

            Try
                Dim strStreamName As String = "Eltelix.WebServices.Settings"
                cts.Init(_sc) 'First initialize the CDBTextStreams object my passing in the BBSessionContext
                'Open up a new stream.  This next line will create the stream in 
                'the database if it does not exist.  If the stream was previously
                'created and just needs to be opened...then this line will do just
                'that...it will open the stream; the stream name is important because 
                'it will allows us to open the same stream...
                cts_CDBTextStream = cts.OpenStream(strStreamName)
                'After the OpenStream method is called the BBSessionContext is not 
                'needed unless OpenStream needs to be called again; the retrieval of
                'the CDBTextStream is not dependent on the BBSessionContext object
                strResult = cts_CDBTextStream.ReadAll 'we simply read everything from the stream
            Catch
                'do nothing...
            Finally
                'release the COM objects...
                If System.Runtime.InteropServices.Marshal.IsComObject(cts) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(cts)
                If Not cts_CDBTextStream Is Nothing Then
                    If System.Runtime.InteropServices.Marshal.IsComObject(cts_CDBTextStream) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(cts_CDBTextStream)

                End If
            End Try

            'if we got a result
            If Not String.IsNullOrWhiteSpace(strResult) Then
                Try
                    Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
                    ' Without a resolver, the settings text is parsed with no external DTDs or
                    ' entities fetched.
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.LoadXml(strResult)
                    ' Takes the first Extension element anywhere in the document; if there is
                    ' none, SelectSingleNode returns Nothing and the NullReferenceException is
                    ' caught below, giving an empty result.
                    strResult = xmlDoc.SelectSingleNode("//Extension").InnerText
                Catch
                    strResult = String.Empty
                End Try
            End If
            'return the value
            Return strResult
        End Function

        Friend ReadOnly Property CurrentStatus As String
            Get
                Return _currentStatus
            End Get
        End Property

        ''' <summary>
        ''' Maps the ProvisioningUrl registry value to a URL suffix: missing or blank gives "", a
        ''' value containing "bbg7ps-test" gives "-test", and any other value gives "-dev".
        ''' </summary>
        Private Function GetEnvironment() As String
            Dim strResult As String = String.Empty
            strResult += RegValue(Microsoft.Win32.RegistryHive.LocalMachine, regDir, provisioningUrlKey)
            Dim environment2 As String = String.Empty
            If String.IsNullOrWhiteSpace(strResult) Then
                environment2 = ""
            Else
                If strResult.Contains("bbg7ps-test") Then
                    environment2 = "-test"
                Else
                    environment2 = "-dev"
                End If
            End If

            Return environment2
        End Function

        Private Function DoesDownloadExist(ByVal ver As String) As Boolean
            Return IO.File.Exists(GetDownloadFileName(ver))
        End Function

        Private ReadOnly Property GetDownloadUrl(ByVal ver As String) As String
            Get
                ' ver is not consulted; the URL always comes from the last service reply, so
                ' _latestVersion must be set first.
                Return _latestVersion.Url
            End Get
        End Property

        Private Function GetBootstrapFileName(ByVal ver As String, ByVal FileName As String) As String
            Return IO.Path.Combine(GetDownloadDirectoryName(ver), FileName)
        End Function

        ''' <summary>
        ''' Creates the download folder, removes any zip already at the target name, then downloads
        ''' synchronously; network or disk errors propagate to DownloadUpdate.
        ''' </summary>
        Private Sub DoDownload(ByVal Ver As String)
            _downloadVersion = Ver
            _downloadDir = GetDownloadDirectoryName(Ver, True)

            Dim destFilename As String = GetDownloadFileName(Ver)
            If IO.File.Exists(destFilename) Then
                IO.File.Delete(destFilename)
            End If

            Dim wc As New System.Net.WebClient()
            wc.DownloadFile(New Uri(Me.GetDownloadUrl(Ver)), destFilename)
        End Sub

        Private Function GetDownloadDirectoryName(ByVal ver As String, Optional ByVal CreateIfNotFound As Boolean = False, Optional ByVal UnderAppLocation As Boolean = False) As String

            Dim appRoot As String = Nothing
            appRoot = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)

            Dim folderRoot As String
            folderRoot = System.IO.Path.Combine(appRoot, "versions", ver & "_" & _uniquePath)

            If CreateIfNotFound Then
                If Not IO.Directory.Exists(folderRoot) Then
                    IO.Directory.CreateDirectory(folderRoot)
                End If
            End If

            Return folderRoot
        End Function

        Private ReadOnly Property UpdaterErrorMessage() As String
            Get
                Dim errMsg As String = Nothing
                If Me.IsUpdateFailure() Then
                    errMsg = IO.File.ReadAllText(GetUpdateErrorFileName(_latestVersion.Version.ToString))
                End If
                Return errMsg
            End Get
        End Property

        Private Function GetUpdateErrorFileName(ByVal ver As String) As String
            Return System.IO.Path.Combine(GetDownloadDirectoryName(ver), "error.log")
        End Function

        Private Function GetDownloadFileName(ByVal Ver As String) As String
            Return IO.Path.Combine(GetDownloadDirectoryName(Ver), String.Format("{0}.zip", Ver))
        End Function

        Private Function IsUpdateFailure() As Boolean
            Return IO.File.Exists(GetUpdateErrorFileName(_latestVersion.Version.ToString))
        End Function

        Private Function IsZipValid() As Boolean
            Dim zf As ICSharpCode.SharpZipLib.Zip.ZipFile = Nothing
            Dim res As Boolean = True
            Try
                zf = New ICSharpCode.SharpZipLib.Zip.ZipFile(GetDownloadFileName(_downloadVersion))
            Catch ex As Exception
                'could not open... not valid.
                res = False
            Finally
                If zf IsNot Nothing Then
                    zf.Close()
                End If
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Writes one zip entry below rootFolder, skipping directory entries; parent folders come
        ''' from each file's own path.
        ''' </summary>
        Private Sub UnzipFile(ByVal rootFolder As String, ByVal ZipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry, ByVal ZipFile As ICSharpCode.SharpZipLib.Zip.ZipFile)
            'check if the entry is a file
            If ZipEntry.IsDirectory = False Then
                'create a new file and write contents to it
                Dim zipFilePath As String = Nothing
                zipFilePath = ZipEntry.Name.Replace("/", System.IO.Path.DirectorySeparatorChar)
                ' Resolving ".." segments before the prefix test means an entry such as "../x.dll"
                ' ends up outside the root and is rejected.
                zipFilePath = System.IO.Path.GetFullPath(System.IO.Path.Combine(rootFolder, zipFilePath))
                Dim rootFullPath As String = System.IO.Path.GetFullPath(rootFolder)
                If Not rootFullPath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
                    ' The trailing separator stops a sibling folder such as versions\1_ab2 from
                    ' matching the root versions\1_ab.
                    rootFullPath &= System.IO.Path.DirectorySeparatorChar
                End If
                If Not zipFilePath.StartsWith(rootFullPath, StringComparison.OrdinalIgnoreCase) Then
                    Throw New System.IO.IOException("The update package contains an entry outside of its folder: " & ZipEntry.Name)
                End If
                If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(zipFilePath)) Then
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(zipFilePath))
                End If
                ' Creates or truncates the file before its contents are written.
                System.IO.File.Create(zipFilePath).Close()

                'read the inputstream from ZipFile and write contents to file
                Dim zipStream As System.IO.Stream = ZipFile.GetInputStream(ZipEntry)
                ' ZipEntry.Size is -1 when the size is unknown, and Math.Max turns that into a
                ' zero-length buffer; a size above Int32.MaxValue makes CInt throw
                ' OverflowException.
                Dim buffer(Math.Max(CInt(ZipEntry.Size), 0) - 1) As Byte
                ' Reads from the entry's decompressed stream until the buffer is full.
                ICSharpCode.SharpZipLib.Core.StreamUtils.ReadFully(zipStream, buffer)

                System.IO.File.WriteAllBytes(zipFilePath, buffer)
                zipStream.Close()
            End If
        End Sub

        Private Sub UnZipPackage(ByVal zipFilePath As String, ByVal unZipFolderLocation As String)
            'create an instance of sciptzip ZipFile object
            Dim ZipFile As ICSharpCode.SharpZipLib.Zip.ZipFile
            ' Opening throws if the download is not a readable zip; DownloadUpdate catches that as
            ' a general failure.
            ZipFile = New ICSharpCode.SharpZipLib.Zip.ZipFile(zipFilePath)
            'iterate through the ZipFile and write the zip file contents to the 
            'specified location
            For Each ZipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry In ZipFile
                ' An IOException from an entry outside the target folder stops extraction at that
                ' entry, and earlier entries stay on disk.
                UnzipFile(unZipFolderLocation, ZipEntry, ZipFile)
            Next
            ZipFile.Close()
        End Sub
    End Class
End Namespace
