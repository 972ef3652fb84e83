' Declares the COM plug-in contract: lifecycle callbacks that receive the shell host or the loaded
' document, name and description queries, front-end customization and constituent-merge callbacks.
' Most parameters are ByRef, so the implementer answers by writing back through them.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Namespace Eltelix.PIA.RE7.BBInterfaces
	<ComImport(), Guid("DFDC6170-3564-11D3-9064-00C04F75D3B8")> _
	Public Interface IBBPlugIn
		<DispId(1610809348)> _
		Sub OnInit(<[In](), Out(), MarshalAs(UnmanagedType.Interface)> ByRef oREHost As IBBShellHost)
		<DispId(1610809351)> _
		Sub onLoad(<[In](), Out(), MarshalAs(UnmanagedType.IDispatch)> ByRef oDoc As Object)
		''' <summary>
		''' bCancel is marshalled in and out, so setting it inside the call is how a refusal reaches
		''' the caller; bShellIsUnloading is input only.
		''' </summary>
		<DispId(1610809349)> _
		Sub OnQueryUnload(<[In](), Out()> ByRef bCancel As Boolean, <[In]()> ByVal bShellIsUnloading As Boolean)
        <DispId(1610809350)> _
        Sub OnClosedown()
        <DispId(1610809352)> _
        Function PluginName() As <MarshalAs(UnmanagedType.BStr)> String
        <DispId(1610809353)> _
        Function PluginDescription() As <MarshalAs(UnmanagedType.BStr)> String
        Sub OnInitWithoutIntentToLoad(ByRef oREHost As IBBShellHost)
        Sub CustomizeFrontEnd_CustomFrontEndItem(ByVal customItem As Integer, ByRef pluginProgId As String, ByRef reserved As Object)
        Sub CustomizeFrontEnd_UseCustomFrontEnd(ByRef useCustomFrontEnd As Boolean, ByRef replaceFrontEnd As Boolean, ByRef numCustomItems As Integer)
        ''' <summary>
        ''' deleteConstit and cancelled are ByRef flags the implementer may set; criteria is an
        ''' untyped Object.
        ''' </summary>
        Sub MergeConstituents_BeforeMergeRecord2(ByRef recordFrom As ConstitData.CRecord, ByRef recordTo As ConstitData.CRecord, ByRef deleteConstit As Boolean, ByRef cancelled As Boolean, ByRef criteria As Object)
        Sub MergeConstituents_AfterMergeRecord2(ByRef recordTo As ConstitData.CRecord, ByRef recordFrom As ConstitData.CRecord, ByRef mbCanceled As Boolean)
        Sub MergeConstituents_AfterMergeRecord(ByRef recordTo As ConstitData.CRecord, ByRef recordFrom As ConstitData.CRecord)
    End Interface
    
End Namespace
