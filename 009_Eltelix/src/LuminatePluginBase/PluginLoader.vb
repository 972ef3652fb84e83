Imports System.IO
Imports System.Reflection
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData

Namespace LuminatePluginBase
    ''' <summary>
    ''' Loads the newest installed plug-in (LuminateOnlineREPluginUI.dll beside this assembly or in
    ''' a versions\ sub-folder) late, so an update unpacked under versions\ is used after a restart.
    ''' </summary>
    Public Class PluginLoader
        Private Const PLUGIN_UI_ASSEMBLY As String = "LuminateOnlineREPluginUI.dll"

        ''' <summary>Creates the plug-in with the session context and initialises it.</summary>
        Public Function LoadPlugin(ByVal sc As IBBSessionContext) As IBBLuminatePluginMain
            ' Probes folders, reads the version in each copy found, then loads the winner. At
            ' least one readable copy must exist, since the chosen path is otherwise Nothing.
            Dim pluginAssembly As Assembly = Assembly.LoadFrom(GetLatestVersionAssemblyPath(CollectFoundVersionPaths(GetProbingPaths())))
            ' throwOnError True makes a missing type fail here. The instance is built with the
            ' session context, and Init then gets the same context.
            Dim plugin As IBBLuminatePluginMain = CType(Activator.CreateInstance(pluginAssembly.GetType("LuminateOnlineREPluginUI.Plugin", True), sc), IBBLuminatePluginMain)
            plugin.Init(sc)
            Return plugin
        End Function

        ''' <summary>Creates the merge of two records from the loaded plug-in's own assembly.</summary>
        Public Function LoadMerge(ByVal console As IBBLuminatePluginMain, ByVal recordFrom As CRecord, ByVal recordTo As CRecord) As IBBLuminateMerge
            ' Merge is taken from the assembly the plug-in already came from, so both always share
            ' a version even if a newer copy has since been unpacked.
            Dim mergeType As Type = console.GetType().Assembly.GetType("LuminateOnlineREPluginUI.Merge", True)
            Return CType(Activator.CreateInstance(mergeType, console, recordFrom, recordTo), IBBLuminateMerge)
        End Function

        ''' <summary>The highest installed plug-in version, or Nothing when none is installed.</summary>
        Public Function GetLatestVersionInstalled() As Version
            Dim foundVersions As Dictionary(Of String, Version) = CollectFoundVersionPaths(GetProbingPaths())
            Dim latestPath As String = GetLatestVersionAssemblyPath(foundVersions)
            ' The winning path is also the dictionary key, so its version is looked up directly.
            Return If(latestPath Is Nothing, Nothing, foundVersions(latestPath))
        End Function

        Private Shared Function GetProbingPaths() As List(Of String)
            Dim probingPaths As New List(Of String)
            Dim exeDirectoryName As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)

            probingPaths.Add(exeDirectoryName)
            Dim versionsPath = Path.Combine(exeDirectoryName, "versions")
            If Directory.Exists(versionsPath) Then
                ' Only the immediate sub-folders of versions are probed, one level deep; without
                ' that folder the assembly's own folder is the only candidate.
                probingPaths.AddRange(Directory.GetDirectories(versionsPath))
            End If

            Return probingPaths
        End Function

        Private Function CollectFoundVersionPaths(ByVal paths As IEnumerable(Of String)) As Dictionary(Of String, Version)
            Dim foundVersions As New Dictionary(Of String, Version)

            For Each folder As String In paths
                Dim filePath As String = Path.Combine(folder, PLUGIN_UI_ASSEMBLY)

                ' Folders without the file add nothing, so a folder can never yield an entry with
                ' no version.
                If File.Exists(filePath) Then
                    Try
                        ' GetAssemblyName reads the version from the file's metadata without
                        ' loading it, so older copies stay unloaded.
                        Dim versionInfo As AssemblyName = AssemblyName.GetAssemblyName(filePath)
                        foundVersions(filePath) = versionInfo.Version
                    Catch ex As FileLoadException
                        ' skip versions that fail to load
                    End Try
                End If
            Next

            Return foundVersions
        End Function

        Private Function GetLatestVersionAssemblyPath(ByVal foundVersionPaths As Dictionary(Of String, Version)) As String
            Dim latestVersionPath = From versionPath In foundVersionPaths
                                    Order By versionPath.Value Descending, New DirectoryInfo(versionPath.Key).LastWriteTime
                                    Select versionPath.Key
            ' An empty dictionary gives Nothing.
            Return latestVersionPath.FirstOrDefault()
        End Function
    End Class
End Namespace
