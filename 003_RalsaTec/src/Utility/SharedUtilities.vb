' Provides shared helpers for XML serialization, for finding types in DLLs near this assembly, and
' for building the custom-service proxy with its headers. GetCustomType with names first checks a
' fixed set of built-in types. It then searches a folder twice through FindAssembly, first by
' file-name prefix and then over every DLL. GetSvcProxy gets the service URL, database numbers and
' credentials from a settings type found by reflection. When that type cannot be resolved, it uses
' a database query cached per connection string instead. The platform context and settings types
' are looked up by name and remembered, including a failed lookup, so the code works whether or
' not those assemblies are loaded.
Imports System.Configuration
Imports System.IO
Imports System.Xml.Serialization
Imports System.Net
Imports System.Reflection
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Eltelix.Web.Content.Common


Namespace Utility
Public Class SharedUtilities
    ''' <summary>
    ''' File pattern for GetFiles; the unfiltered FindAssembly pass and GetCustomType(Type) both
    ''' load every file it matches.
    ''' </summary>
    Private Const ALL_DLLS As String = "*.dll"

#Region "Constants"
    ''' <summary>
    ''' Ids of rows in dbo.setting read by GetServiceProxySettingsFromDB. The URL, DB number and
    ''' EEDbNumberSettingId rows are read as stored, and the user and password rows through
    ''' DECRYPTBYKEY.
    ''' </summary>
    Private Const CustomServiceURL As Integer = 34
    Private Const CustomServiceDBNumber As Integer = 35
    Private Const CustomServiceUser As Integer = 36
    Private Const CustomServicePassword As Integer = 37
    Private Const EEDbNumberSettingId As Integer = 83

    ''' <summary>
    ''' Lazy-lookup cache: the Checked flag records that Type.GetType was already tried, so a type
    ''' missing from the app domain is not searched for again on every access.
    ''' </summary>
    Private Shared _platformContextTypeChecked As Boolean
    Private Shared _platformContextType As Object

    Private Shared _coreSettingsTypeChecked As Boolean
    Private Shared _coreSettingsType As Object

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns Nothing for Nothing or empty input (Len of Nothing is 0) and also for any exception
    ''' during deserialization, so callers cannot tell a parse failure from no input.
    ''' </summary>
    Public Shared Function XMLDeserializeObject(ByVal XML As String, ByVal Type As Type) As Object
        Try
            If Len(XML) > 0 Then
                Dim xmlDeSerialize As New XmlSerializer(Type)
                Return xmlDeSerialize.Deserialize(New StringReader(XML))
            End If
        Catch
        End Try
        Return Nothing
    End Function
    Public Shared Function XMLSerializeObject(ByVal value As Object) As String
        If value Is Nothing Then
            Return ""
        End If
        ' Serializes by the runtime type of value, not a declared type. It then rewinds the memory
        ' stream and reads it back through a StreamReader to get the text.
        Dim s As New XmlSerializer(value.GetType)
        Dim ms As New MemoryStream()
        Dim sw As New StreamWriter(ms)
        s.Serialize(sw, value)
        ms.Position = 0
        Dim oReader As New StreamReader(ms)
        Dim xml As String = oReader.ReadToEnd()
        ms.Close()
        oReader.Close()
        Return xml
    End Function
    ''' <summary>
    ''' CodeBase is the file URI the assembly was loaded from; it is turned into a local path before
    ''' the directory is taken.
    ''' </summary>
    Private Shared Function GetBinFolderPath() As String
        Dim uri As New Uri(Assembly.GetExecutingAssembly.CodeBase)
        Return Path.GetDirectoryName(uri.LocalPath)
    End Function
    ''' <summary>
    ''' During a web request the bin folder itself is searched; with no HttpContext the Custom
    ''' subfolder of the bin folder is used instead.
    ''' </summary>
    Public Shared Function GetCustomFolderPath() As String
        If HttpContext.Current IsNot Nothing Then
            Return GetBinFolderPath()
        end if

        Return Path.Combine(GetBinFolderPath(), "Custom")
    End Function

    'Overload to include isBBAppFx flag
    Public Shared Function GetCustomType(ByVal sAssemblyName As String, _
                                          ByVal sTypeName As String,
                                          ByVal bCustomFolder As Boolean) As Type
        Return GetCustomTypeInternal(sAssemblyName, sTypeName, bCustomFolder, false)
    End Function

     Public Shared Function GetCustomType(ByVal sAssemblyName As String, _
                                          ByVal sTypeName As String,
                                          ByVal bCustomFolder As Boolean,
                                          ByVal isBBAppFx As Boolean) As Type
        Return GetCustomTypeInternal(sAssemblyName, sTypeName, bCustomFolder, isBBAppFx)
    End Function

    ''' <summary>
    ''' Both names must be non-empty or the result is Nothing. sTypeName is checked against
    ''' GetIntrinsicType first, so "System.Int32" returns Integer without touching disk, and
    ''' sAssemblyName is then ignored. Otherwise isBBAppFx selects the bin folder; without it,
    ''' GetCustomFolderPath is used.
    ''' </summary>
    Private Shared Function GetCustomTypeInternal(ByVal sAssemblyName As String, _
                                          ByVal sTypeName As String,
                                          ByVal bCustomFolder As Boolean,
                                          ByVal isBBAppFx As Boolean) As Type
        Dim result As Type = Nothing


        If Len(sAssemblyName) > 0 AndAlso Len(sTypeName) > 0 Then
            result = GetIntrinsicType(sTypeName)
            If result Is Nothing Then
                Dim dirPath As String
                If (isBBAppFx) Then
                    dirPath = GetBinFolderPath() + Path.DirectorySeparatorChar
                Else
                    dirPath = GetCustomFolderPath() + Path.DirectorySeparatorChar
                End If

                Dim dir As New DirectoryInfo(dirPath)
                ' The first pass loads only DLLs whose file name starts with the assembly name.
                ' The second pass catches an assembly whose file name differs from its identity
                ' name.
                Dim fileCustomAssembly As Assembly = FindAssembly(dir, dirPath, sAssemblyName, True) 'filtering on name

                If (fileCustomAssembly Is Nothing) Then
                    'if we didn't find the assembly by name, try again without the filter
                    fileCustomAssembly = FindAssembly(dir, dirPath, sAssemblyName, False)
                End If

                If fileCustomAssembly IsNot Nothing Then
                    ' Assembly.GetType returns Nothing when the type is not in the found assembly,
                    ' so result can still be Nothing here.
                    result = fileCustomAssembly.GetType(sTypeName)
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the first DLL whose loaded identity name equals sAssemblyName, ignoring case, or
    ''' Nothing. Example: for "Foo" with filtering, Foo.Bar.dll and Foo.dll both match the pattern.
    ''' Foo.Bar.dll loads with name Foo.Bar, fails the compare, and the loop moves on to Foo.dll.
    ''' Files that fail to load are skipped silently, and every file tried stays loaded in the app
    ''' domain through LoadFrom.
    ''' </summary>
    Private Shared Function FindAssembly(ByVal dir As DirectoryInfo, ByVal sDirName as String, ByVal sAssemblyName as String, ByVal filterDirOnName As Boolean) As Assembly
        Dim fileCustomAssembly As Assembly = Nothing
        Dim bFoundAssembly As Boolean = False
        
        Dim dllFilesToSearch As FileInfo()
        
        If (filterDirOnName) Then
            ' Extension is compared as an ordinary case-sensitive string, so only files ending
            ' exactly in ".dll" pass this filter.
            dllFilesToSearch = (From file As FileInfo In dir.GetFiles(sAssemblyName + "*") _
                                    Where file.Extension = ".dll" _
                                    Select file).ToArray() 'force to array so if we later re-assign we won't reference old enumeration
        Else dllFilesToSearch = (dir.GetFiles(ALL_DLLS))
        End if

        For Each file As FileInfo In dllFilesToSearch
            Try
                Dim fileName As String = Path.Combine(sDirName, file.Name)
                fileCustomAssembly = Assembly.LoadFrom(fileName)
                If String.Equals(fileCustomAssembly.GetName().Name, sAssemblyName, StringComparison.OrdinalIgnoreCase) Then
                    bFoundAssembly = True
                    Exit For
                End If
            Catch ex As Exception
            End Try
        Next

        ' fileCustomAssembly still holds the last assembly loaded even when none matched, so the
        ' flag, not the variable, decides the result.
        If (bFoundAssembly) Then
            Return fileCustomAssembly
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first type in the custom folder's DLLs that carries the attribute given by
    ''' myType, without checking inherited attributes. Any file whose types cannot be listed, or
    ''' that fails in any other way, is skipped. The result is Nothing for a Nothing argument or
    ''' when nothing matches.
    ''' </summary>
    Public Shared Function GetCustomType(ByVal myType As Type) As Type
        Dim typeFound As Type = Nothing

        If (Not myType Is Nothing) Then

            Dim bFoundType As Boolean
            Dim fileCustomAssembly As Assembly = Nothing     'Iterate through custom assemblies

            Dim dirPath As String = GetCustomFolderPath() + Path.DirectorySeparatorChar
            Dim dir As New DirectoryInfo(dirPath)

            For Each file As FileInfo In dir.GetFiles(ALL_DLLS)
                Try
                    ' Plain concatenation works because dirPath already ends with the separator.
                    Dim fileName As String = dirPath + file.Name
                    fileCustomAssembly = Assembly.LoadFrom(fileName)

                    For Each fileType As Type In fileCustomAssembly.GetTypes
                        If fileType.IsDefined(myType, False) Then
                            bFoundType = True
                            typeFound = fileType
                            Exit For
                        End If
                    Next

                    If (bFoundType) Then
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
        End If

        Return typeFound
    End Function

    ''' <summary>
    ''' Maps eleven System type names, compared in lower case, to their types; for example
    ''' "SYSTEM.STRING" and "System.String" both give String. Any other name, including other
    ''' framework types such as System.Guid, returns Nothing.
    ''' </summary>
    Private Shared Function GetIntrinsicType(ByVal sTypeName As String) As Type
        Select Case LCase(sTypeName)
            Case "system.boolean"
                Return GetType(Boolean)
            Case "system.byte"
                Return GetType(Byte)
            Case "system.char"
                Return GetType(Char)
            Case "system.datetime"
                Return GetType(DateTime)
            Case "system.decimal"
                Return GetType(Decimal)
            Case "system.double"
                Return GetType(Double)
            Case "system.int32"
                Return GetType(Integer)
            Case "system.int64"
                Return GetType(Long)
            Case "system.int16"
                Return GetType(Short)
            Case "system.single"
                Return GetType(Single)
            Case "system.string"
                Return GetType(String)
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Escapes each single quote with a backslash, so O'Neil becomes O\'Neil. Nothing or empty
    ''' input yields an empty string.
    ''' </summary>
    Public Shared Function ReplaceSpecialChars(ByVal value As String) As String
        If Len(value) > 0 Then
            Return value.Replace("'", "\'")
        Else
            Return ""
        End If
    End Function

''' <summary>
''' Settings come from the reflected settings type when it resolves, and connString is then unused;
''' otherwise they come from the database at connString. A missing setting keeps the defaults below:
''' empty URL, user name and password, and 0 for both database numbers.
''' </summary>
Private Overloads Shared Function GetSvcProxyInternal(ByVal bNeedDBNum As Boolean, ByVal connString As String) As CustomService.CustomService
        Dim proxy As New CustomService.CustomService
        proxy.Credentials = CredentialCache.DefaultCredentials
        Dim DBNumToUse As Integer
        Dim EEDBNumToUse As Integer
        Dim sUrl As String = ""
        DBNumToUse = 0
        EEDBNumToUse = 0
        Dim sServiceUserName As String = ""
        Dim sServicePassword As String = ""

        If CoreSettingsType Is Nothing Then
            GetServiceProxySettingsFromDB(connString, sUrl, DBNumToUse, EEDBNumToUse, sServiceUserName, sServicePassword)
        Else
            GetServiceProxySettingsFromSettings(sUrl, DBNumToUse, EEDBNumToUse, sServiceUserName, sServicePassword)
        End If

        proxy.Url = sUrl

        ' The authorization header is always set. The connection-info header carrying both
        ' database numbers is attached only when bNeedDBNum is True.
        proxy.ServiceAuthorizationHeaderValue = New CustomService.ServiceAuthorizationHeader
        If bNeedDBNum Then
            Dim infoHeader As New CustomService.ConnectionInfoHeader
            infoHeader.DBNumberToUse = DBNumToUse
            infoHeader.EEDBNumberToUse = EEDBNumToUse
            proxy.ConnectionInfoHeaderValue = infoHeader
        End If
        With proxy.ServiceAuthorizationHeaderValue
            .ServiceUserName = sServiceUserName
            .ServicePassword = sServicePassword
        End With

        Return proxy
    End Function

    ''' <summary>
    ''' Uses the ConnectionString property, which prefers the platform context's connection string
    ''' over the application setting.
    ''' </summary>
    Public Overloads Shared Function GetSvcProxy(Optional ByVal bNeedDBNum As Boolean = True) As CustomService.CustomService
        Return GetSvcProxyInternal(bNeedDBNum, ConnectionString)
    End Function

    ''' <summary>
    ''' Always attaches the database-number header and uses the caller's connection string for the
    ''' database lookup.
    ''' </summary>
    Public Overloads Shared Function GetSvcProxy(ByVal connString As String) As CustomService.CustomService
        Return GetSvcProxyInternal(True, connString)
    End Function

    Private Shared Sub GetServiceProxySettingsFromDB(ByVal connString As String, ByRef sUrl As String, ByRef DBNumToUse As Integer, ByRef EEDBNumToUse As Integer, ByRef sServiceUserName As String, ByRef sServicePassword As String)
        ' Static locals in a Shared method are shared by every caller, so settings are read once
        ' per app domain for each connection string. Later edits to dbo.setting
        ' are not seen until restart. The dictionary is assigned only after the query succeeds, and
        ' an empty result is not kept, so after a failed query the next call runs it again.
        Static keysListLock As New Object
        Static settingsByConnection As New Collections.Concurrent.ConcurrentDictionary(Of String, Dictionary(Of Integer, String))
        Dim serviceProxySettings As Dictionary(Of Integer, String) = Nothing

        ' Double-checked lookup: the outer test skips the lock on the usual cached path. The test
        ' is repeated inside the lock so two threads that miss together run the query only once.
        If Not settingsByConnection.TryGetValue(connString, serviceProxySettings) OrElse serviceProxySettings.Count = 0 Then
            SyncLock keysListLock
                If Not settingsByConnection.TryGetValue(connString, serviceProxySettings) OrElse serviceProxySettings.Count = 0 Then
                    Dim loadedSettings As New Dictionary(Of Integer, String)()
                    'Keys will be encrypted/decrypted using the infinity database key?
                    Dim sSQL As String = _
                    "BEGIN TRY EXEC dbo.USP_GET_KEY_ACCESS;" + _
                    "SELECT [id], [value] FROM dbo.setting WHERE id IN (" & CustomServiceURL.ToString & "," & CustomServiceDBNumber.ToString & "," & EEDbNumberSettingId.ToString & ")" + _
                    " UNION SELECT [id], coalesce(convert(nvarchar(1024),DECRYPTBYKEY(value)), '') as 'value' FROM dbo.setting WHERE id IN (" & CustomServiceUser.ToString & "," & CustomServicePassword.ToString & "); CLOSE symmetric key sym_BBInfinity;" +
                    "END TRY BEGIN CATCH CLOSE symmetric key sym_BBInfinity; END CATCH"

                    ' The batch opens the key through dbo.USP_GET_KEY_ACCESS and returns the URL
                    ' and both database numbers as stored. It returns the user and password
                    ' decrypted, with NULL results turned into empty strings, and then closes the
                    ' key. If a step fails, the CATCH block still closes the key.
                    Using cn As New SqlConnection(connString)
                        Dim cm As New SqlCommand(sSQL, cn)
                        cn.Open()
                        Dim dr As SqlDataReader = cm.ExecuteReader
                        Do While dr.Read
                            loadedSettings.Add(dr.GetInt32(0), dr.GetSqlString(1))
                        Loop
                        dr.Close()
                    End Using
                    serviceProxySettings = loadedSettings
                    settingsByConnection(connString) = loadedSettings
                End If
            End SyncLock
        End If

        ' Each value is copied only when its row is present, so a missing row leaves the caller's
        ' default in place.
        If serviceProxySettings.ContainsKey(CustomServiceURL) Then
            sUrl = serviceProxySettings.Item(CustomServiceURL)
        End If

        If serviceProxySettings.ContainsKey(CustomServiceDBNumber) Then
            ' Val reads leading numeric text and gives 0 when the text does not start with a
            ' number: "12" gives 12 and "" gives 0.
            DBNumToUse = Val(serviceProxySettings.Item(CustomServiceDBNumber))
        End If

        If serviceProxySettings.ContainsKey(EEDbNumberSettingId) Then
            EEDBNumToUse = Val(serviceProxySettings.Item(EEDbNumberSettingId))
        End If

        If serviceProxySettings.ContainsKey(CustomServiceUser) Then
            sServiceUserName = serviceProxySettings.Item(CustomServiceUser)
        End If

        If serviceProxySettings.ContainsKey(CustomServicePassword) Then
            sServicePassword = serviceProxySettings.Item(CustomServicePassword)
        End If
    End Sub

    ''' <summary>
    ''' Reads each value from a public static property of the reflected settings type and
    ''' lower-cases the URL. An absent property yields Nothing, which becomes 0 in the integer
    ''' assignments.
    ''' </summary>
    Private Shared Sub GetServiceProxySettingsFromSettings(ByRef sUrl As String, ByRef DBNumToUse As Integer, ByRef EEDBNumToUse As Integer, ByRef sServiceUserName As String, ByRef sServicePassword As String)
        sUrl = LCase(CurrentPlatformSetting("CustomServiceURL").ToString())
        DBNumToUse = CurrentPlatformSetting("CustomServiceDBNumber")
        sServiceUserName = CurrentPlatformSetting("CustomServiceUser")
        sServicePassword = CurrentPlatformSetting("CustomServicePassword")
        EEDBNumToUse = CurrentPlatformSetting("EEDBNumber")
    End Sub

#End Region

    ''' <summary>
    ''' Typed as Object so GetProperty is late-bound. Type.GetType returns Nothing rather than
    ''' throwing when the type is not found, and the checked flag keeps that lookup from being
    ''' repeated.
    ''' </summary>
    Private Shared ReadOnly Property PlatformContextType() As Object
        Get
            If _platformContextType Is Nothing AndAlso Not _platformContextTypeChecked Then
                _platformContextType = Type.GetType("Eltelix.AppFx.ContentManagement.Platform.Core.Context, Eltelix.AppFx.ContentManagement.Platform.Core")
                _platformContextTypeChecked = True
            End If

            Return _platformContextType
        End Get
    End Property

    ''' <summary>
    ''' Reads the public static Current property of the context type, giving Nothing when the type
    ''' or the property does not exist or Current itself is Nothing.
    ''' </summary>
    Private Shared ReadOnly Property CurrentPlatformContext() As Object
        Get
            If PlatformContextType IsNot Nothing Then
                Dim contextCurrentProperty = PlatformContextType.GetProperty("Current", System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public)

                If contextCurrentProperty IsNot Nothing Then
                    Return contextCurrentProperty.GetValue(Nothing, Nothing)
                End If
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>The control's page, or the page handling the request while the control is on none yet.</summary>
    Friend Shared Function HostPage(ByVal ctl As System.Web.UI.Control) As System.Web.UI.Page
        ' If reads the request handler only when ctl.Page is Nothing, and that path needs an
        ' active HttpContext whose handler is a Page.
        Return If(ctl.Page, CType(HttpContext.Current.Handler, System.Web.UI.Page))
    End Function

    ''' <summary>
    ''' Prefers the instance ConnectionString property of the current platform context. With no
    ''' context, or no such property, it falls back to the ConnectionString application setting with
    ''' an empty default. CurrentPlatformContext is evaluated again for GetValue, so Current is read
    ''' twice.
    ''' </summary>
    Friend Shared ReadOnly Property ConnectionString() As String
        Get
            If CurrentPlatformContext IsNot Nothing Then
                Dim connectionStringProperty = PlatformContextType.GetProperty("ConnectionString", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)

                If connectionStringProperty IsNot Nothing Then
                    Return connectionStringProperty.GetValue(CurrentPlatformContext, Nothing)
                End If
            End If

            Return App.GetAppSetting("ConnectionString", "")
        End Get
    End Property

    ''' <summary>
    ''' Whether this resolves decides where GetSvcProxyInternal reads the proxy settings from.
    ''' </summary>
    Private Shared ReadOnly Property CoreSettingsType() As Object
        Get
            If _coreSettingsType Is Nothing AndAlso Not _coreSettingsTypeChecked Then
                _coreSettingsType = Type.GetType("Eltelix.Web.Content.Core.Settings, Eltelix.Web.Content.Core")
                _coreSettingsTypeChecked = True
            End If

            Return _coreSettingsType
        End Get
    End Property

    ''' <summary>
    ''' Looks up a public static property by the exact key name, so a key with no matching property
    ''' yields Nothing rather than an error.
    ''' </summary>
    Private Shared ReadOnly Property CurrentPlatformSetting(ByVal key As String) As Object
        Get
            If CoreSettingsType IsNot Nothing Then
                Dim currentProperty = CoreSettingsType.GetProperty(key, System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.Public)

                If currentProperty IsNot Nothing Then
                    Return currentProperty.GetValue(Nothing, Nothing)
                End If
            End If

            Return Nothing
        End Get
    End Property


End Class
End Namespace
