' A user control that hosts an ActiveX web browser through WebBrowserWrapper and relays its
' events. Status text and progress go to Status, back/forward availability and the page title are
' tracked, and most browser events raise StateChange. The first completed document after Navigate2
' sizes the browser once and docks it to fill, and DocumentComplete is the hook for subclasses.
' Serialization stores the no-restrictions flag and rebuilds the wrapper with it when
' deserializing.
Imports System.Drawing
Imports System.ComponentModel
Imports Eltelix.Core
Imports System.Runtime.Serialization
Imports Microsoft.PIA.IE.ShDocVw
Imports System.Windows.Forms.AxHost

Namespace Controls

	<Serializable()> _
	Partial Public Class BBBrowser


#Region "Public Events"
		Public Delegate Sub StateChangeEventHandler(ByVal sender As Object, ByVal args As EventArgs)
		Public Event StateChange As StateChangeEventHandler
#End Region

		Private moCust As WebBrowserWrapper
		Private mInitNav As Boolean
		Private mbInitSize As Boolean

		Private mbNoRestrictions As Boolean

		Public Sub New(ByVal bNoRestrictions As Boolean)
			'This call is required by the Windows Form Designer.
			mbNoRestrictions = bNoRestrictions
			InitializeComponent()
			LocalInit()
		End Sub

		Public Sub New()
			MyClass.New(False)
		End Sub

		Private Sub LocalInit()
			With Me
				' The same flag is given for both wrapper options.
				moCust = New WebBrowserWrapper(AxWebBrowser1, mbNoRestrictions, mbNoRestrictions)
			End With
		End Sub

#Region "Serialize"
		''' <summary>
		''' The flag and the wrapper are restored in the Deserialize override.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			MyBase.New(info, context)

		End Sub
#End Region


		'Process Navigation requests by (possibly) untrusted "customer" 
		'code...
		Public Sub Navigate2(ByVal URL As String)
			' mInitNav gates DocumentComplete: until Navigate2 has been called, completed
			' documents neither call the hook nor raise StateChange.
			mInitNav = True
			AxWebBrowser1.Navigate2(URL)
		End Sub

		Private Sub AxWebBrowser1_StatusTextChange(ByVal sender As Object, ByVal e As AxMicrosoft.PIA.IE.ShDocVw.DWebBrowserEvents2_StatusTextChangeEvent) Handles AxWebBrowser1.StatusTextChange
			Status.UpdateUIStatus(e.text)
		End Sub

		Private Sub AxWebBrowser1_ProgressChange(ByVal sender As Object, ByVal e As AxMicrosoft.PIA.IE.ShDocVw.DWebBrowserEvents2_ProgressChangeEvent) Handles AxWebBrowser1.ProgressChange
			' The progress maximum and the current progress are passed through unchanged alongside
			' the current status text.
			Status.UpdateUIStatusWithProgress(AxWebBrowser1.StatusText, False, 0, e.progressMax, e.progress)
		End Sub

		Private Sub AxWebBrowser1_DocumentComplete(ByVal sender As Object, ByVal e As AxMicrosoft.PIA.IE.ShDocVw.DWebBrowserEvents2_DocumentCompleteEvent) Handles AxWebBrowser1.DocumentComplete

			If (mInitNav = True) Then
				' Sizing happens on the first completed document only. Once docked to fill, the
				' mbInitSize flag stops SetBoundsCore from setting the browser bounds by hand.
				If (mbInitSize = False) Then
					mbInitSize = True
					AxWebBrowser1.Bounds = BBMinMaxFrame.GetClientRect(Me, False)
					AxWebBrowser1.Dock = DockStyle.Fill
					AxWebBrowser1.Update()
				End If
				' Subclasses receive the loaded document as an mshtml.HTMLDocument.
				DocumentComplete(CType(AxWebBrowser1.Document, mshtml.HTMLDocument))

				RaiseEvent StateChange(Me, New EventArgs)

			End If

		End Sub


		Public Overridable Sub DocumentComplete(ByVal oDoc As mshtml.HTMLDocument)
			'NO-OP 

		End Sub

		Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)

			' Bounds changes on a disposed control are ignored.
			If (BBControlBase.IsDisposedControl(Me)) Then
				Return
			End If

			MyBase.SetBoundsCore(x, y, width, height, specified)

			' Until the first document completes, the browser bounds follow the control's client
			' rect by hand.
			If (mbInitSize = False) Then
				If (Not AxWebBrowser1 Is Nothing) Then AxWebBrowser1.Bounds = BBMinMaxFrame.GetClientRect(Me, True)
			End If
		End Sub

#Region "Serializable"
		'not serialized manually - because we inherit from a serializable component.
		Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.GetObjectData(info, context)
			' The key is prefixed with the runtime type name, and Deserialize builds the same key,
			' so both must see the same type.
			info.AddValue(MyClass.GetType.Name & "mbNoRestrictions", mbNoRestrictions)
		End Sub

		''' <summary>
		''' The order matters: the designer components come first, then the flag is read, then the
		''' wrapper is built with it, and the base restores its state last.
		''' </summary>
		Protected Overrides Sub Deserialize(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			InitializeComponent()
			Try
				mbNoRestrictions = CType(info.GetValue(MyClass.GetType.Name & "mbNoRestrictions", GetType(Boolean)), Boolean)
			Catch ex As Exception
				' If the value cannot be read, the flag drops to False and the exception is
				' rethrown, so LocalInit and the base restore do not run.
				mbNoRestrictions = False
				Throw ex
			End Try
			LocalInit()
			MyBase.Deserialize(info, context)
		End Sub

#End Region

		Private mbBackEnabled As Boolean
		Private mbForwardEnabled As Boolean

		Private Sub AxWebBrowser1_CommandStateChange(ByVal sender As Object, ByVal e As AxMicrosoft.PIA.IE.ShDocVw.DWebBrowserEvents2_CommandStateChangeEvent) Handles AxWebBrowser1.CommandStateChange

			' Only the back and forward commands are tracked, but StateChange is raised for every
			' command notification.
			Select Case e.command
				Case CommandStateChangeConstants.CSC_NAVIGATEBACK
					mbBackEnabled = e.enable
				Case CommandStateChangeConstants.CSC_NAVIGATEFORWARD
					mbForwardEnabled = e.enable
			End Select

			RaiseEvent StateChange(Me, New EventArgs)
		End Sub

		Public ReadOnly Property BackEnabled() As Boolean
			Get
				Return mbBackEnabled
			End Get
		End Property

		Public ReadOnly Property ForwardEnabled() As Boolean
			Get
				Return mbForwardEnabled
			End Get
		End Property


		Private Sub AxWebBrowser1_DownloadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles AxWebBrowser1.DownloadComplete
			RaiseEvent StateChange(Me, New EventArgs)
		End Sub

		Private Sub AxWebBrowser1_DownloadBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles AxWebBrowser1.DownloadBegin
			RaiseEvent StateChange(Me, New EventArgs)
		End Sub

		Private Sub AxWebBrowser1_NavigateComplete2(ByVal sender As Object, ByVal e As AxMicrosoft.PIA.IE.ShDocVw.DWebBrowserEvents2_NavigateComplete2Event) Handles AxWebBrowser1.NavigateComplete2
			RaiseEvent StateChange(Me, New EventArgs)
		End Sub


		Private msTitle As String
		Public ReadOnly Property Title() As String
			Get
				Return msTitle
			End Get
		End Property

		Private Sub AxWebBrowser1_TitleChange(ByVal sender As Object, ByVal e As AxMicrosoft.PIA.IE.ShDocVw.DWebBrowserEvents2_TitleChangeEvent) Handles AxWebBrowser1.TitleChange
			' The title is cached so the read-only Title property can return it without asking the
			' browser.
			msTitle = e.text
			RaiseEvent StateChange(Me, New EventArgs)
		End Sub
	End Class

End Namespace
