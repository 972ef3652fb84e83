' Declares the COM contract for a plug-in's document metadata: setup with a session context, a
' system-validity check, shutdown, and four read-only properties describing the document.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Namespace Eltelix.PIA.RE7.BBInterfaces
	<ComImport(), Guid("B7C3579E-F69C-11D3-BE01-00C04F20D2DD")> _
	Public Interface IBBPlugInInfo
		<DispId(1610809344)> _
		Sub CloseDown()
		<DispId(1610809345)> _
		Sub Init(<[In](), Out(), MarshalAs(UnmanagedType.Interface)> ByRef oSC As IBBSessionContext)
		<DispId(1610809346)> _
		Function ValidForSystem() As Boolean
		ReadOnly Property DocumentName() As String
		ReadOnly Property DocumentType() As REShellDocumentTypes
		ReadOnly Property HeaderCaption() As String
		ReadOnly Property HeaderImage() As String
	End Interface
End Namespace
