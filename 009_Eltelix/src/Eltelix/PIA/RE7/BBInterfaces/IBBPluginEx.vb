' Declares one COM method that passes the shell host in and out; IBBPlugIn also declares a method
' of this name, but without attributes.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Namespace Eltelix.PIA.RE7.BBInterfaces
	<ComImport(), Guid("BFAA8532-A919-47BC-9F0F-FC745A6EDB17")> _
	Public Interface IBBPluginEx
		<DispId(1610809344)> _
		Sub OnInitWithoutIntentToLoad(<[In](), Out(), MarshalAs(UnmanagedType.Interface)> ByRef oREHost As IBBShellHost)
	End Interface
End Namespace
