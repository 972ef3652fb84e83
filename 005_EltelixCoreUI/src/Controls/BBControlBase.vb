Imports Eltelix.Core.Exceptions

Namespace Controls

    ''' <summary>Base class for all controls that hosts appearance and XML serialization functionality.</summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class BBControlBase
        Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

#Region " windows API "

        Public Structure SCROLLINFO
            Public cbSize As Integer
            Public fMask As Integer
            Public nMin As Integer
            Public nMax As Integer
            Public nPage As Integer
            Public nPos As Integer
            Public nTrackPos As Integer
            Public Sub New(ByVal fMask As Integer)
                cbSize = System.Runtime.InteropServices.Marshal.SizeOf(Me)
                Me.fMask = fMask
            End Sub
        End Structure

        Private Declare Function GetScrollInfo Lib "user32" Alias "GetScrollInfo" (ByVal hWnd As System.Runtime.InteropServices.HandleRef, ByVal n As Integer, ByRef lpScrollInfo As SCROLLINFO) As Integer
        Private Declare Function SetScrollInfo Lib "user32" Alias "SetScrollInfo" (ByVal hWnd As System.Runtime.InteropServices.HandleRef, ByVal n As Integer, ByRef lpcScrollInfo As SCROLLINFO, ByVal Bool As Boolean) As Integer

        Private Declare Function CreateRectRgnIndirect Lib "gdi32" (ByRef lpRect As DrawingResources.BBThemeMgr.API_RECT_STRUCT) As IntPtr
        Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As IntPtr

        Private Const SIF_RANGE As Integer = &H1
        Private Const SIF_PAGE As Integer = &H2
        Private Const SIF_POS As Integer = &H4
        Private Const SIF_DISABLENOSCROLL As Integer = &H8
        Private Const SIF_TRACKPOS As Integer = &H10
        Private Const SIF_ALL As Integer = (SIF_RANGE Or SIF_PAGE Or SIF_POS Or SIF_TRACKPOS)

        Private Const WM_ERASEBKGND As Integer = &H14
        Private Const WM_HSCROLL As Integer = &H114
        Private Const WM_VSCROLL As Integer = &H115
        Private Const WM_MOUSEWHEEL As Integer = &H20A

        Private Const SB_BOTH As Integer = 3
        Private Const SB_CTL As Integer = 2
        Private Const SB_ENDSCROLL As Integer = 8
        Private Const SB_LINEDOWN As Integer = 1
        Private Const SB_LINERIGHT As Integer = 1
        Private Const SB_LINELEFT As Integer = 0
        Private Const SB_LINEUP As Integer = 0
        Private Const SB_PAGEDOWN As Integer = 3
        Private Const SB_PAGELEFT As Integer = 2
        Private Const SB_PAGERIGHT As Integer = 3
        Private Const SB_PAGEUP As Integer = 2
        Private Const SB_HORZ As Integer = 0
        Private Const SB_VERT As Integer = 1
        Private Const SB_LEFT As Integer = 6
        Private Const SB_RIGHT As Integer = 7
        Private Const SB_TOP As Integer = 6
        Private Const SB_BOTTOM As Integer = 7
        Private Const SB_THUMBPOSITION As Integer = 4
        Private Const SB_THUMBTRACK As Integer = 5

        Private Sub DoScroll(ByVal hRef As System.Runtime.InteropServices.HandleRef, ByVal ScrollAmount As Integer, ByVal MaxAmount As Integer, ByVal bVertically As Boolean)
            Dim scrlInfo As SCROLLINFO
            If ScrollAmount = 0 Then Return
            Dim scrlType As Integer

            scrlInfo = New SCROLLINFO(SIF_POS)
            Dim scrlMsg As Integer = WM_HSCROLL + Math.Abs(CInt(bVertically))

            ' Get the current position of the scroll bar
            scrlType = 0 + Math.Abs(CInt(bVertically))

            If GetScrollInfo(hRef, scrlType, scrlInfo) Then
                scrlInfo.nPos += ScrollAmount
                If scrlInfo.nPos <= 0 Then
                    WndProc(System.Windows.Forms.Message.Create(Handle, scrlMsg, New System.IntPtr(SB_TOP), New System.IntPtr(0)))
                    Exit Sub
                ElseIf scrlInfo.nPos >= MaxAmount Then
                    WndProc(System.Windows.Forms.Message.Create(Handle, scrlMsg, New System.IntPtr(SB_BOTTOM), New System.IntPtr(0)))
                    Exit Sub
                End If

                scrlInfo.fMask = SIF_POS

                ' Set the new position of the thumb (scroll box).
                SetScrollInfo(hRef, scrlType, scrlInfo, False)

                If scrlInfo.nPos > 32767 Then scrlInfo.nPos = 0
                WndProc(System.Windows.Forms.Message.Create(Handle, scrlMsg, _
                    New System.IntPtr(MakeDWord(SB_THUMBPOSITION, CShort(scrlInfo.nPos))), New System.IntPtr(0)))

            End If

        End Sub

        Protected Overridable Sub AdjustScrollPos(ByVal RelativeAmount As System.Drawing.Size)
            If IsHandleCreated Then
                If RelativeAmount.IsEmpty Then Exit Sub
                If Type.GetType("Mono.Runtime") IsNot Nothing Then ' Mono has no user32: scroll through AutoScrollPosition
                    AutoScrollPosition = New System.Drawing.Point(-AutoScrollPosition.X + RelativeAmount.Width, -AutoScrollPosition.Y + RelativeAmount.Height) : Exit Sub
                End If
                Dim MaxSize As System.Drawing.Size = AutoScrollMinSize - ClientSize
                Dim hRef As New System.Runtime.InteropServices.HandleRef(Me, Me.Handle)
                DoScroll(hRef, RelativeAmount.Height, MaxSize.Height, True)
                DoScroll(hRef, RelativeAmount.Width, MaxSize.Width, False)
            End If
        End Sub

        Private Function MakeDWord(ByVal LoWord As Short, ByVal HiWord As Short) As Integer
            Return CInt(HiWord * 65536 Or (LoWord And 65535L))
        End Function

#End Region

#Region " Overrides & Mtembers "

#Region " ExceptionHandling "
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' this is going to be the worst case scenatio, most of the class formats will bypass this constructor!
            m_savedSI = info
            m_savedContext = context
        End Sub
#End Region

        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Gets or sets whether or not this control uses the TAB key to get the focus.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ControlCanBeSelected() As Boolean
            Get
                Return Not mCantSelect
            End Get
            Set(ByVal Value As Boolean)
                If Value.Equals(mCantSelect) Then
                    mCantSelect = Not Value
                    SetStyle(WS_EX_CLIENTEDGE, Not mCantSelect)
                    UpdateStyles()
                End If
            End Set
        End Property
        Private mCantSelect As Boolean

        Public Property ToolTipText() As String
            Get
                Return mToolTipText
            End Get
            Set(ByVal value As String)
                If Not Me.AutoDisplayTip Then
                    mToolTipText = value
                Else
                    If value Is Nothing Then
                        If Not mToolTipText Is Nothing Then
                            mToolTipText = Nothing
                            Me.RegisterTip(mToolTipText)
                        End If
                    Else
                        If Not value.Equals(mToolTipText) Then
                            mToolTipText = value
                            Me.RegisterTip(mToolTipText)
                        End If
                    End If
                End If
            End Set
        End Property
        <NonSerialized()> Private mToolTipText As String
        <NonSerialized()> Private mManualTip As Boolean

        Public Property AutoDisplayTip() As Boolean
            Get
                Return Not mManualTip
            End Get
            Set(ByVal value As Boolean)
                If value = mManualTip Then
                    mManualTip = Not value
                    If mManualTip Then
                        Me.RegisterTip(Nothing)
                    Else
                        Me.RegisterTip(mToolTipText)
                    End If
                End If
            End Set
        End Property

        Private Sub RegisterTip(ByVal tip As String)
            If mToolTipProvider Is Nothing Then
                mToolTipProvider = New System.Windows.Forms.ToolTip
                mToolTipProvider.ShowAlways = True
                mToolTipProvider.Active = True
            End If
            mToolTipProvider.SetToolTip(Me, tip)
        End Sub

        Private mToolTipProvider As System.Windows.Forms.ToolTip

        ''' <summary>
        ''' Returns a reference to the control cast to a BBControlBase
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' Often times it is neccessary to call default properties and methods, but
        ''' if "meORform." is used, only default members of the base class will be
        ''' available.  This provides an alternative to casting with the additional
        ''' benefit of showing all of the possible members of BBControlBase once 
        ''' you hit the decimal of Me.Self.  This can be used during development if your
        ''' control inherits from a control and you need quick access to the base control
        ''' as well.
        ''' </remarks>
        Public Function Self() As BBControlBase
            Return Me
        End Function

        ''' <summary>
        ''' Returns a reference to the parent BBControlBase instance of this control, or Nothing/Null if it does not exist.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' Can be useful even under release conditions because it casts to BBControlBase and 
        ''' will crawl the ladder of parent controls until it fails to find a BBControlBase instance.
        ''' </remarks>
        Protected Overridable Function ParentBBControl() As BBControlBase
            Dim oCtl As System.Windows.Forms.Control = Me.Parent
            Do Until oCtl Is Nothing
                If TypeOf oCtl Is BBControlBase Then
                    Exit Do
                End If
                oCtl = oCtl.Parent
            Loop
            If Not oCtl Is Nothing Then
                Return DirectCast(oCtl, BBControlBase)
            End If
        End Function

        ''' <summary>
        ''' Gets or sets the bordertstyle to display around this control.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property BorderStyle() As System.Windows.Forms.BorderStyle
            Get
                Return mBorderstyle
            End Get
            Set(ByVal Value As System.Windows.Forms.BorderStyle)
                If mBorderstyle <> Value Then
                    mBorderstyle = Value
                    UpdateStyles()
                End If
            End Set
        End Property
        Private mBorderstyle As System.Windows.Forms.BorderStyle = System.Windows.Forms.BorderStyle.None

        Private Const WS_BORDER As Integer = &H800000 '< Technically, these are signed values.  They absolutely MUST be.
        Private Const WS_EX_CLIENTEDGE As Integer = &H200S ' 512
        ''' <summary>CreateParams will return Nothing/Null if the control is unloading.</summary>
        ''' <remarks>
        ''' </remarks>
        Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
            Get
                If BBControlBase.IsDisposedControl(Me) Then Return Nothing
                Dim parms As System.Windows.Forms.CreateParams = MyBase.CreateParams
                parms.ExStyle = parms.ExStyle And (Not WS_EX_CLIENTEDGE)
                parms.Style = parms.Style And (Not WS_BORDER)
                Select Case BorderStyle
                    Case System.Windows.Forms.BorderStyle.FixedSingle
                        parms.Style = parms.Style Or WS_BORDER
                    Case System.Windows.Forms.BorderStyle.Fixed3D
                        parms.ExStyle = parms.ExStyle Or WS_EX_CLIENTEDGE
                End Select
                Return parms
            End Get
        End Property

#End Region

#Region " Initialization/Disposal/Serialization "

        ''' <summary>
        ''' Populates the serialization information.  Does nothing in the base implementation.
        ''' </summary>
        ''' <param name="info"> A SerializationInfo object to populate with data. </param>
        ''' <param name="context"> A StreamingContext structure describing the source and destination of the serialized stream. </param>
        ''' <remarks></remarks>
        Public Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        End Sub

        ''' <summary>
        ''' Inheritor can pick this up to perform its own custom restore stuff
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        ''' <remarks>
        ''' Does nothing in the base implementation.  This is simply a convenient 
        ''' overload to allow the savef objects to be accesed outside the constructor.
        ''' </remarks>
        Protected Overridable Sub Deserialize(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        End Sub

        ''' <summary>
        ''' Handles restoring the object after serialization.  If an object requires
        ''' custom fixups, override Deserialize instead of this method.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <remarks>Set the saved fields to nothng to make sure that the garbage collector collects it</remarks>
        Protected Overloads Sub OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
            Deserialize(m_savedSI, m_savedContext)
            m_savedSI = Nothing
            m_savedContext = Nothing
        End Sub

        ''' <summary>
        ''' these will contain the deserialized contents of the object
        ''' </summary>
        ''' <remarks>
        ''' Set the saved fields to nothng to make sure that the garbage collector collects it
        ''' </remarks>
        <NonSerialized()> Private m_savedSI As System.Runtime.Serialization.SerializationInfo
        <NonSerialized()> Private m_savedContext As System.Runtime.Serialization.StreamingContext

        ''' <summary>Exposes control as byte array</summary>
        ''' <returns></returns>
        ''' <remarks>This can be passed to other .Net assemblies to be loaded up and parsed natively</remarks>
        Public Function ToBytes() As Byte()
            Dim memStream As New System.IO.MemoryStream
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            formatter.Serialize(memStream, Me)
            ToBytes = memStream.ToArray
            memStream.Close()
            formatter = Nothing
        End Function

        ''' <summary>Returns whether the control is missing, disposed or being disposed.</summary>
        Public Shared Function IsDisposedControl(ByVal ctl As System.Windows.Forms.Control) As Boolean
            If ctl Is Nothing Then Return True
            If ctl.IsDisposed Then Return True
            If ctl.Disposing Then Return True
            Return False
        End Function

        ''' <summary>This method restores XML data to a control (?)</summary>
        Public Shared Function FromXML(ByVal XMLData As String) As BBControlBase
            Dim memStream As New System.IO.MemoryStream
            Dim sw As New System.IO.StreamWriter(memStream)
            Try
                sw.Write(XMLData)
                sw.Flush()
                memStream.Position = 0
                Dim sF As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter
                sF.Binder = New ControlXmlBinder
                Return DirectCast(sF.Deserialize(memStream), BBControlBase)
            Catch ex As Exception
                Throw ex
            Finally
                memStream.Close()
                sw.Close()
            End Try
        End Function

        ''' <summary>Limits the types that FromXML may create to controls, drawing types and simple data types.</summary>
        Private NotInheritable Class ControlXmlBinder
            Inherits System.Runtime.Serialization.SerializationBinder
            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As System.Type
                Dim t As System.Type = System.Type.GetType(typeName & ", " & assemblyName, False)
                Dim e As System.Type = t
                Do While Not e Is Nothing AndAlso e.HasElementType
                    e = e.GetElementType()
                Loop
                If e Is Nothing OrElse Not (e.IsPrimitive OrElse e.IsEnum OrElse e Is GetType(String) OrElse e Is GetType(Decimal) OrElse e Is GetType(DateTime) _
                        OrElse e.Assembly Is GetType(System.Drawing.Color).Assembly _
                        OrElse e.Assembly Is GetType(BBControlBase).Assembly OrElse GetType(BBControlBase).IsAssignableFrom(e)) Then
                    Throw New System.Runtime.Serialization.SerializationException("Type not permitted in control XML: " & typeName)
                End If
                Return t
            End Function
        End Class

        ''' <summary>Converts control to XML string</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ToXML() As String
            Dim memStream As New System.IO.MemoryStream
            Dim sF As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter
            sF.Serialize(memStream, Me)
            Dim sr As System.IO.StreamReader
#If Not Debug Then
            Try
#End If
                memStream.Position = 0
                sr = New System.IO.StreamReader(memStream)
                Return sr.ReadToEnd
#If Not Debug Then
            Catch ex As Exception
                Throw New EltelixException("Unable to serialize " & Me.GetType.FullName, ex)
            Finally
                If Not sr Is Nothing Then sr.Close()
                memStream.Close()
            End Try
#End If
        End Function

#End Region

#Region " Special Keyboard Handling "

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            If Not IsDisposedControl(Me) Then
                MyBase.OnKeyDown(e)
                Me.LastKeyDownArgs = e
            End If
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
            If Not IsDisposedControl(Me) Then
                If Not Me.LastKeyDownArgs Is Nothing Then
                    If e.Modifiers.Equals(Me.LastKeyDownArgs.Modifiers) Then
                        If e.KeyData.Equals(Me.LastKeyDownArgs.KeyData) Then
                            MyBase.OnKeyUp(e)
                        End If
                    End If
                End If
                Me.LastKeyDownArgs = Nothing
            End If
        End Sub

        <NonSerialized()> Friend LastKeyDownArgs As System.Windows.Forms.KeyEventArgs

#End Region

#Region " Theme Support "

        Protected Overrides Sub OnSystemColorsChanged(ByVal e As System.EventArgs)
            If Not IsDisposedControl(Me) Then
                DrawingResources.DrawHelpers.BrushCache().Reset()
                MyBase.OnSystemColorsChanged(e)
            End If
        End Sub

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            If m.Msg = 794 Then ' WM_THEMECHANGED
                MyBase.WndProc(m)
                If DrawingResources.BBThemeMgr.OverrideXPThemes Then
                    DrawingResources.BBThemeMgr.OverrideXPThemes = False
                    Try : InvokeThemeChanged()
                    Finally
                        DrawingResources.BBThemeMgr.OverrideXPThemes = True
                    End Try
                Else
                    InvokeThemeChanged()
                End If
                Invalidate()
            Else
                MyBase.WndProc(m)
            End If
        End Sub ' WndProc

        ''' <summary>Causes theme release and reload.  Simulates what occurs when WndProc is called by theme change.</summary>
        Protected Sub InvokeThemeChanged()
            OnReleaseThemes(System.EventArgs.Empty)
            If IsHandleCreated Then
                doThemeChanged()
                PerformLayout()
            End If
        End Sub

        Private Sub doThemeChanged()
            Dim gfx As Graphics
            Try
                gfx = Me.CreateGraphics
                Me.OnThemesChanged(New PaintEventArgs(gfx, ClientRectangle))
            Catch ex As Exception
                'eat it
            Finally
                If Not gfx Is Nothing Then gfx.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Occurs before the system Theme changes, and when handle is destroyed.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        <System.ComponentModel.Description("Occurs before the system Theme changes, and when handle is destroyed.")> _
        Protected Overridable Sub OnReleaseThemes(ByVal e As System.EventArgs)
        End Sub

        ''' <summary>
        ''' Occurs when then system Theme changes, and when the handle is created.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        <System.ComponentModel.Description("Occurs when then system Theme changes, and when the handle is created.")> _
        Protected Overridable Sub OnThemesChanged(ByVal e As System.Windows.Forms.PaintEventArgs)
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
            OnReleaseThemes(e)
            doThemeChanged()
            MyBase.OnHandleCreated(e)
        End Sub

        Protected Overrides Sub OnHandleDestroyed(ByVal e As System.EventArgs)
            OnReleaseThemes(e)
            MyBase.OnHandleDestroyed(e)
        End Sub

#End Region

#Region " Prevent recursive Focus call "

        Protected Overrides Sub [Select](ByVal directed As Boolean, ByVal forward As Boolean)
            MyBase.Select(directed, forward)
            If Me.Focused AndAlso Me.Controls.Count > 0 Then
                Dim bResultOfSelect As Boolean = Me.SelectNextControl(Nothing, forward, True, True, False)
            End If
        End Sub

#End Region

        Protected Overrides Sub OnMouseHover(ByVal e As System.EventArgs)
            MyBase.OnMouseHover(e)
            If Me.AutoDisplayTip Then
                Me.RegisterTip(Me.ToolTipText)
            Else
                Me.RegisterTip(Nothing)
            End If
        End Sub

    End Class ' BBControlBase

End Namespace ' Controls
