' Declares the COM session interface: the registry root and message-box caption are read-write
' strings, and the rest are read-only lookups. SessionEnvironment is the default property, so
' ctx(option) calls it.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Namespace Eltelix.PIA.RE7.BBInterfaces
	<ComImport(), Guid("9C06FD18-0D04-11D2-BC7D-00E0290E1347")> _
	Public Interface IBBSessionContext
		<DispId(1745027076)> _
		Property RegRoot() As <MarshalAs(UnmanagedType.BStr)> String
		<DispId(1745027073)> _
		Property MsgBoxCaption() As <MarshalAs(UnmanagedType.BStr)> String
		ReadOnly Property CurrentUserID() As Integer
		ReadOnly Property InstalledCountry() As bbInstalledCountries
		ReadOnly Property Security() As IBBSecurityAccess
		''' <summary>
		''' Returns an untyped Object per string key; Option Strict Off lets callers convert it
		''' implicitly.
		''' </summary>
		ReadOnly Property SuperData(key As String) As Object
		ReadOnly Property Transactor() As IBBTransactor
		ReadOnly Property VersionInfo(which As BBVersionInfo) As Integer
		Default ReadOnly Property SessionEnvironment(lEnvironmentOption As EBBEnvironmentOptions) As Object
	End Interface
End Namespace
