' Declares only the default SessionEnvironment property, with a DispId, and marshals its result as
' a VARIANT through UnmanagedType.Struct.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Namespace Eltelix.PIA.RE7.BBInterfaces
	<ComImport(), Guid("0069592C-03C3-499D-8560-C5609514950C")> _
	Public Interface IBBSessionContext2
		<DispId(1610809350)> _
		Default ReadOnly Property SessionEnvironment(<[In]()> ByVal lEnvironmentOption As EBBEnvironmentOptions) As <MarshalAs(UnmanagedType.Struct)> Object
	End Interface
End Namespace
