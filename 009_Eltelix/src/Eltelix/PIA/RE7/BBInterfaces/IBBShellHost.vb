Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Namespace Eltelix.PIA.RE7.BBInterfaces
	''' <summary>
	''' The GUID must match the host's interface so the runtime treats the
	''' two as the same type.
	''' </summary>
	<ComImport(), Guid("659ADB4F-33CA-11D3-9062-00C04F75D3B8")> _
	Public Interface IBBShellHost
		<DispId(1745027075)> _
		ReadOnly Property SessionContext() As <MarshalAs(UnmanagedType.Interface)> IBBSessionContext
	End Interface
	''' <summary>
	''' Values cross COM as plain integers, so they must equal the host's numbering.
	''' </summary>
	<Guid("659ADB52-33CA-11D3-9062-00C04F75D3B8")> _
	Public Enum REShellDocumentTypes
		redocHTMLPage = 1
		redocActiveXDocument = 2
		REDocTypeGIFT = 1
	End Enum
End Namespace
