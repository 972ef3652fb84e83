Option Strict On
Option Explicit On

Imports System
Imports System.IO
Imports System.IO.Path
Imports System.Configuration
Imports System.Collections
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Eltelix.Core.UtilityCode
Imports Microsoft.Win32
Imports Eltelix.Core.Exceptions

Namespace Settings
    
    Public Module Util
        ''' <summary>
        ''' Root path under which every per-application settings key lives; GetRegistryAppKeyName
        ''' and the UserIni constructor build the same prefix from their own copies of the literal,
        ''' so a change here must be made in all three places.
        ''' </summary>
        Public Const BBROOTKEYNAME As String = "Software\Eltelix\.Net"
        ''' <summary>
        ''' Gets the RegistryKey associated with a given config section stored in the 
        ''' Registry.
        ''' </summary>
        ''' <param name="sAppKeyname">The app or key name stored underneath the root key</param>
        ''' <param name="sConfigSectionName">The name of the config section (without "Config_".</param>
        ''' <remarks>Returns null if anything goes wrong.</remarks>
        Public Function GetRegistryKeyForSection(ByVal sAppKeyname As String, ByVal sConfigSectionName As String) As RegistryKey
            ' The section name is appended exactly as passed, with no prefix added, so a caller
            ' must supply the full subkey name as it appears under the application key.
            Dim sKeyName As String = GetRegistryAppKeyName(sAppKeyname) & "\" & sConfigSectionName

            ' Opens read-only under HKEY_LOCAL_MACHINE; OpenSubKey returns Nothing when the key
            ' does not exist, and the caller owns and must close any key returned.
            Return Registry.LocalMachine.OpenSubKey(sKeyName, False)
        End Function


        ''' <summary>
        ''' Gets the app key entry name given the root base key.
        ''' </summary>
        ''' <param name="sAppKeyName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetRegistryAppKeyName(ByVal sAppKeyName As String) As String
            ' For an application key name "App" this gives "Software\Eltelix\.Net\App", which is
            ' relative to whichever hive the caller opens it in.
            Return "Software\Eltelix\.Net\" & sAppKeyName
        End Function


        ''' <summary>
        ''' Gets config section names stored in the registry.
        ''' </summary>
        ''' <param name="sAppKeyName">The application keyname to get the section names from.</param>
        ''' <remarks>Returns an empty array on a failure rather than Nothing.</remarks>
        Public Function GetRegistryConfigSections(ByVal sAppKeyName As String) As String()
            Dim oKey As RegistryKey
            Dim oCol As New ArrayList
            Dim sKeyName As String

            sKeyName = GetRegistryAppKeyName(sAppKeyName)
            ' Read-only open of the application key; Nothing here means the application has no
            ' sections, which falls through to an empty result.
            oKey = Registry.LocalMachine.OpenSubKey(sKeyName)
            Dim sNames() As String = Nothing
            If (oKey IsNot Nothing) Then
                Try
                    ' The Finally closes the key even if reading the subkey names throws, and that
                    ' exception still reaches the caller.
                    sNames = oKey.GetSubKeyNames
                Finally
                    oKey.Close()
                End Try
            End If

            Dim sName As String
            Dim sResult() As String
            If Not sNames Is Nothing Then
                ' Return each name that starts with "Config_"
                For Each sName In sNames
                    ' Upper-casing first makes the prefix match case-insensitive, so "config_A"
                    ' and "CONFIG_A" both qualify; names are kept in their original casing.
                    If sName.ToUpper.StartsWith("CONFIG_") Then
                        oCol.Add(sName)
                    End If
                Next
            End If
            ' The sort gives callers a stable alphabetical order regardless of the order in which
            ' the registry lists the subkeys.
            oCol.Sort()
            ' With no matches the count is 0, so the upper bound is -1 and the result is a
            ' zero-length array rather than Nothing.
            ReDim sResult(oCol.Count - 1)
            oCol.CopyTo(sResult)
            Return sResult
        End Function


    End Module

    Public Class UserIni
        Implements IDisposable

        ''' <summary>
        ''' Writable key under HKEY_CURRENT_USER that all reads and writes are relative to; it is
        ''' held open for the object's lifetime and released only by Dispose.
        ''' </summary>
        Private m_oRegistryKey As RegistryKey

        Public ReadOnly Property RootKey() As RegistryKey
            Get
                Return m_oRegistryKey
            End Get
        End Property


        Public Sub New(ByVal AppKeyName As String)
            ' Len returns 0 for both Nothing and an empty string, so either one is rejected before
            ' any registry access.
            If Len(AppKeyName) = 0 Then
                Throw New System.ArgumentException(StringLocalizer.BBString("UserIni must be initialized with an AppKeyName string"))
            End If

            ' CreateSubKey opens the key if it already exists or creates it otherwise, and returns
            ' it writable, so later PutIni and Delete calls can change it.
            m_oRegistryKey = Registry.CurrentUser.CreateSubKey("Software\Eltelix\.Net\" & AppKeyName)
        End Sub

        Public Function GetIni(ByVal section As String, ByVal key As String, ByVal defaultValue As Boolean) As Boolean
            ' The Boolean default goes through the Integer overload, where True becomes -1; any
            ' non-zero stored number reads back as True, and a stored non-numeric string reads
            ' back as False because Val gives 0.
            Return (GetIni(section, key, CType(defaultValue, Integer)) <> 0)
        End Function


        Public Function GetIni(ByVal section As String, ByVal key As String, ByVal defaultValue As Integer) As Integer
            ' Reads the value as a string and parses its leading number with Val, so "42abc" gives
            ' 42 and "abc" gives 0; a missing value returns the default because the default itself
            ' is passed down as its string form.
            GetIni = CType(Val(GetIni(section, key, CStr(defaultValue))), Integer)
        End Function

        ''' <summary>
        ''' Deletes a value stored directly under the root key; errors such as a missing value are
        ''' swallowed.
        ''' </summary>
        Public Sub DeleteValue(ByVal valuename As String)
            Try
                m_oRegistryKey.DeleteValue(valuename)
            Catch
            End Try
        End Sub

        Public Sub DeleteValue(ByVal section As String, ByVal valuename As String)
            Dim oRegKey As RegistryKey = Nothing

            Try
                ' Opened writable, because DeleteValue on a read-only key would fail; a missing
                ' section simply leaves nothing to do.
                oRegKey = m_oRegistryKey.OpenSubKey(section, True)
                If Not oRegKey Is Nothing Then
                    ' Passing False stops DeleteValue from throwing when the value is absent.
                    oRegKey.DeleteValue(valuename, False)
                End If
            Catch ex As Exception
            Finally
                If oRegKey IsNot Nothing Then
                    oRegKey.Close()
                End If
            End Try
        End Sub

        Public Sub DeleteSection(ByVal section As String)
            Try
                ' Removes the section and all its subkeys; a missing section or any other failure
                ' is silently ignored.
                m_oRegistryKey.DeleteSubKeyTree(section)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Puts an ini with the given string.  This function throws exceptions.
        ''' </summary>
        ''' <param name="section"></param>
        ''' <param name="key"></param>
        ''' <param name="value"></param>
        ''' <remarks></remarks>
        Public Overloads Sub PutIni(ByVal section As String, ByVal key As String, ByVal value As String)
            Dim oRegKey As RegistryKey
            ' CreateSubKey creates the section if needed, so writing to a new section needs no
            ' separate setup step.
            oRegKey = m_oRegistryKey.CreateSubKey(section)
            Try
                ' The value is always written as a string, so the Integer and Boolean overloads
                ' store text such as "5" or "-1", which the numeric GetIni overloads parse back.
                oRegKey.SetValue(key, value)
            Catch theException As Exception
                ' Wrap and rethrow any exception:
                Throw New EltelixException("Unable to put ini value " _
                    & RootKey.Name & "\" & section _
                    & ":" & key, theException)
            Finally
                ' The section key is closed even when the write fails and the wrapped exception is
                ' propagating.
                oRegKey.Close()
            End Try
        End Sub


        Public Overloads Sub PutIni(ByVal section As String, ByVal key As String, ByVal value As Integer)
            Call PutIni(section, key, CStr(value))
        End Sub

        Public Overloads Sub PutIni(ByVal section As String, ByVal key As String, ByVal value As Boolean)
            ' CInt(True) is -1 in Visual Basic, so True is stored as "-1" and False as "0".
            Call PutIni(section, key, CInt(value))
        End Sub

        Public Function GetIni(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
            Dim oRegKey As RegistryKey
            ' Read-only open; a missing section is not an error and yields the default below.
            oRegKey = m_oRegistryKey.OpenSubKey(section, False)
            If Not oRegKey Is Nothing Then
                Try
                    ' GetValue returns the default when the key is absent, and CStr turns
                    ' non-string registry data, such as a DWORD, into text.
                    GetIni = CStr(oRegKey.GetValue(key, defaultValue))
                Catch theException As Exception
                    ' Wrap and rethrow any exception:
                    Throw New EltelixException("Unable to get ini value " _
                        & RootKey.Name & "\" & section _
                        & ":" & key, theException)
                Finally
                    oRegKey.Close()
                End Try
            Else
                GetIni = defaultValue
            End If
        End Function

        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' The null check makes a second Dispose a no-op; no other member may be called after
            ' Dispose because the root key is cleared.
            If Not m_oRegistryKey Is Nothing Then
                m_oRegistryKey.Close()
                m_oRegistryKey = Nothing
            End If
        End Sub
    End Class

    Public MustInherit Class ConfigSettingBase

        Public Sub New()
            ' The parameterless constructor always fills settings from the application
            ' configuration file, never from the registry.
            LoadFromFile()
        End Sub

        ''' <summary>
        ''' Loads the attributes from the app.config or web.config file.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub LoadFromFile()
            ' Loop through all of the fields, find out if they have ConfigSettingAttributes, and
            ' fill those in:

            Dim oFields() As FieldInfo = Me.GetType.GetFields()
            ' Only public fields are returned by GetFields, so non-public fields are never filled,
            ' even if they carry the attribute.
            Dim oAttType As Type = GetType(ConfigSettingAttribute)

            Dim oReader As New AppSettingsReader

            Dim oSettingObject As Object
            Dim oCfg As ConfigSettingAttribute
            Dim oField As FieldInfo
            For Each oField In oFields
                oCfg = CType(Attribute.GetCustomAttribute(oField, oAttType), ConfigSettingAttribute)

                If Not oCfg Is Nothing Then
                    Try
                        ' Enum fields are read as their underlying integer type, because
                        ' AppSettingsReader converts the text to the requested type and would not
                        ' produce an enum directly.
                        oSettingObject = oReader.GetValue(oCfg.SettingName, If(oField.FieldType.IsEnum, [Enum].GetUnderlyingType(oField.FieldType), oField.FieldType))
                    Catch ex As InvalidOperationException When ConfigurationManager.AppSettings(oCfg.SettingName) Is Nothing
                        If oCfg.Required Then
                            Throw New EltelixException("The setting '" & oCfg.SettingName & "' is required in the app.config file '" & AppDomain.CurrentDomain.SetupInformation.ConfigurationFile() & "'", ex)
                        Else
                            ' An optional setting that is missing from the file takes the
                            ' attribute's default value, which can be Nothing.
                            oSettingObject = oCfg.DefaultValue
                        End If
                    Catch ex As Exception
                        ' Rethrow the exception.
                        Throw ex
                    End Try

                    ' A Nothing value leaves the field with whatever value it already holds.
                    If (oSettingObject IsNot Nothing) Then
                        ' Special case enums:
                        If oField.FieldType.IsEnum Then
                            ' Wraps the underlying integer back into the field's enum type, so
                            ' SetValue receives a value of the exact field type.
                            oSettingObject = [Enum].ToObject(oField.FieldType, oSettingObject)
                        End If
                        oField.SetValue(Me, oSettingObject)
                    End If
                End If
            Next
        End Sub

        Private Function GetRegistryValue(ByVal sSettingName As String, ByVal oType As Type, ByVal oKey As RegistryKey) As Object
            Dim oReturn As Object = Nothing

            ' We only know a small subset of settings here that we can handle:
            Try
                ' GetValue returns the data in its registry form: a string for string values and
                ' an Integer for DWORD values.
                oReturn = oKey.GetValue(sSettingName, Nothing)

                ' Values that already have the field's type are returned unchanged; types not
                ' listed below are also returned unconverted.
                If (oReturn IsNot Nothing) AndAlso (Not oReturn.GetType Is oType) Then
                    ' Force it to the right type since it's coming back as
                    ' the wrong one.
                    Select Case Type.GetTypeCode(oType)
                        Case Type.GetTypeCode(GetType(Boolean))
                            ' For example, a string value "True" read for a Boolean field becomes
                            ' True here.
                            oReturn = CBool(oReturn)
                        Case Type.GetTypeCode(GetType(String))
                            oReturn = CStr(oReturn)
                        Case Type.GetTypeCode(GetType(Int16))
                            oReturn = CShort(oReturn)
                        Case Type.GetTypeCode(GetType(DateTime))
                            oReturn = CDate(oReturn)
                        Case Type.GetTypeCode(GetType(Int32))
                            oReturn = CInt(oReturn)
                        Case Type.GetTypeCode(GetType(Decimal))
                            oReturn = CDec(oReturn)
                        Case Type.GetTypeCode(GetType(Single))
                            oReturn = CSng(oReturn)
                    End Select
                End If

            Catch ex As Exception
                ' This can get thrown if there's a type conversion error, etc.
                Throw New EltelixException("Unable to read registry setting '" & sSettingName & "'", ex)
            End Try

            Return oReturn
        End Function

        Public Sub New(ByVal sAppKeyName As String, ByVal sRegistryConfigSection As String)
            ' An empty or missing section name means the registry is not used and the
            ' configuration file is read instead.
            If Len(sRegistryConfigSection) = 0 Then
                LoadFromFile()
            Else
                Dim oFields() As FieldInfo = Me.GetType.GetFields()
                Dim oAttType As Type = GetType(ConfigSettingAttribute)

                Dim oCfg As ConfigSettingAttribute
                Dim oField As FieldInfo

                Dim oRegSettingObject As Object
                Dim oKey As RegistryKey

                ' Settings are looked up in HKEY_LOCAL_MACHINE under the application key and
                ' section, while UserIni works under HKEY_CURRENT_USER.
                oKey = GetRegistryKeyForSection(sAppKeyName, sRegistryConfigSection)
                If Not oKey Is Nothing Then
                    Try
                        For Each oField In oFields
                            oCfg = CType(Attribute.GetCustomAttribute(oField, oAttType), ConfigSettingAttribute)

                            If Not oCfg Is Nothing Then
                                ' A conversion failure inside GetRegistryValue is raised as an
                                ' EltelixException and ends the whole load, because the loop does
                                ' not catch it.
                                oRegSettingObject = GetRegistryValue(oCfg.SettingName, oField.FieldType, oKey)
                                If oRegSettingObject Is Nothing Then
                                    If (oCfg.Required) Then
                                        Throw New EltelixException("The setting '" & oCfg.SettingName & "' is required in the app.config file '" & AppDomain.CurrentDomain.SetupInformation.ConfigurationFile() & "'")
                                    Else
                                        ' The registry path applies the same required/default
                                        ' rules as the file path, so a field behaves the same
                                        ' whichever source is used.
                                        oRegSettingObject = oCfg.DefaultValue
                                    End If
                                End If

                                If (oRegSettingObject IsNot Nothing) Then
                                    ' Special case for enums:
                                    If oField.FieldType.IsEnum Then
                                        oRegSettingObject = [Enum].ToObject(oField.FieldType, oRegSettingObject)
                                    End If
                                    oField.SetValue(Me, oRegSettingObject)
                                End If
                            End If
                        Next
                    Finally
                        ' Closes the section key even when a required setting is missing and the
                        ' loop throws.
                        oKey.Close()
                    End Try
                Else
                    ' A section key that does not exist makes the whole object fall back to the
                    ' configuration file rather than fail.
                    LoadFromFile()
                End If
            End If
        End Sub
    End Class

    ' Identifies a config setting that can be used with the ConfigSettingBase class.
    <AttributeUsageAttribute(System.AttributeTargets.Field, AllowMultiple:=False)> _
    Public Class ConfigSettingAttribute
        Inherits Attribute

        Public SettingName As String
        ''' <summary>
        ''' True unless one of the default-taking constructors is used, so a setting declared with
        ''' only a name must be present in its source.
        ''' </summary>
        Public Required As Boolean = True
        ''' <summary>
        ''' Used only when the setting is absent; it must be convertible to the field's type or to
        ''' the enum's underlying type, since it is assigned with SetValue.
        ''' </summary>
        Public DefaultValue As Object

        Public Sub New(ByVal settingName As String)
            Me.SettingName = settingName
        End Sub
        Public Sub New(ByVal settingName As String, ByVal defaultVal As Integer)
            Me.SettingName = settingName
            ' Supplying a default makes the setting optional.
            Me.Required = False
            Me.DefaultValue = defaultVal
        End Sub
        Public Sub New(ByVal settingName As String, ByVal defaultVal As Boolean)
            Me.SettingName = settingName
            Me.Required = False
            Me.DefaultValue = defaultVal
        End Sub

        Public Sub New(ByVal settingName As String, ByVal defaultVal As String)
            Me.SettingName = settingName
            Me.Required = False
            Me.DefaultValue = defaultVal
        End Sub

    End Class

End Namespace
