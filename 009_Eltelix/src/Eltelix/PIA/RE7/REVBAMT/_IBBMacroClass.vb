' Declares the COM macro interface: Authenticate passes a serial number and a third-party name in
' and out as BSTRs, OnConnection receives the application object, and OnDisconnection takes
' nothing.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Namespace Eltelix.PIA.RE7.REVBAMT
	<ComImport(), Guid("F89DE7F5-D3CB-11D5-A70C-00B0D029A7D3")> _
	Public Interface _IBBMacroClass
		<DispId(1610809344)> _
		Sub Authenticate(<[In](), Out(), MarshalAs(UnmanagedType.BStr)> ByRef sSerialNumber As String, <[In](), Out(), MarshalAs(UnmanagedType.BStr)> ByRef sThirdPartyName As String)
        <DispId(1610809345)> _
        Sub OnConnection(<[In](), MarshalAs(UnmanagedType.Interface)> ByVal Application As REApplicationMT)
        <DispId(1610809346)> _
        Sub OnDisconnection()
    End Interface
End Namespace
