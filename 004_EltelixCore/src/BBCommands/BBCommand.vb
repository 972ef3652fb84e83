Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports System.IO

Namespace BBCommands

  ''' <summary>
  ''' Holds all command state in one properties object, and every public setter follows the same
  ''' pattern: clone the current properties, change one field on the clone, then pass the clone to
  ''' SetProperties so that listeners get one StateChanged event with the old and new values.
  ''' </summary>
  <Serializable()> Public Class BBCommand
    Inherits Serialization.BBSerializableObject

    ''' <summary>
    ''' Raised only through InvokeDetach, which passes along the provider the command is being
    ''' detached from.
    ''' </summary>
    Public Event OnDetach(ByVal sender As Object, ByVal args As BBCommandDetachArgs)
    ''' <summary>
    ''' Raised by InvokeStateChange, and only when notifications are not suspended and the args
    ''' report that changes were made.
    ''' </summary>
    Public Event StateChanged(ByVal sender As Object, ByVal args As BBCommandStateChangeArgs)
    ''' <summary>
    ''' Raised by InvokeUpdate whenever it is called; SuspendNotifications has no effect on it.
    ''' </summary>
    Public Event UpdateState(ByVal sender As Object, ByVal args As EventArgs)

    ''' <summary>
    ''' Setters replace this object instead of changing it in place, so the OldProps clone taken in
    ''' SetProperties stays a true before-image.
    ''' </summary>
    Protected LocalProps As New BBCommandProperties

    ''' <summary>
    ''' Before-image captured when notifications become suspended; it is compared with LocalProps
    ''' when they are resumed, and is Nothing at all other times.
    ''' </summary>
    <NonSerialized()> _
    Private CachedProps As BBCommandProperties

    ''' <summary>
    ''' Nested flag, so suspend and resume calls can be paired and only the outermost transition
    ''' changes the effective value.
    ''' </summary>
    <NonSerialized()> _
    Private mSuspendNotifications As New NestedBoolean

    ''' <summary>
    ''' Not serialized, so a deserialized command has no provider until one is assigned again.
    ''' </summary>
    <NonSerialized()> _
    Private mProvider As BBCommandProvider

#Region "Constructors"

    ''' <summary>
    ''' Serialization constructor; it only forwards to the base class.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal CommandProps As BBCommandProperties)
      ' Stores a clone rather than the caller's instance, so later edits by the caller do not
      ' reach this command; passing Nothing keeps the default properties.
      If Not CommandProps Is Nothing Then LocalProps = CommandProps.Clone
    End Sub

    Public Sub New(ByVal ID As String, _
                   ByVal Text As String, _
                   ByVal Enabled As Boolean, _
                   ByVal Visible As Boolean, _
                   ByVal Checked As Boolean, _
                   ByVal Grouping As String, _
                   ByVal ImageKey As String, _
                   ByVal IsDefault As Boolean, _
                   ByVal Shortcut As Shortcut, _
                   ByVal ClickHandler As EventHandler)

      ' Writes straight into LocalProps instead of going through SetProperties, so constructing a
      ' command never raises StateChanged.
      With LocalProps
        .ID = ID
        .Text = Text
        .Enabled = Enabled
        .Visible = Visible
        .Checked = Checked
        .Grouping = Grouping
        .ImageKey = ImageKey
        .IsDefault = IsDefault
        .Shortcut = Shortcut
        .Handler = ClickHandler
      End With
    End Sub

    Public Sub New(ByVal ID As String, _
                   ByVal Text As String, _
                   ByVal Enabled As Boolean, _
                   ByVal Visible As Boolean, _
                   ByVal Checked As Boolean, _
                   ByVal Grouping As String, _
                   ByVal ImageKey As String, _
                   ByVal IsDefault As Boolean, _
                   ByVal ClickHandler As EventHandler)

      ' Each shorter overload fills in defaults and chains down to the full constructor: Enabled
      ' True, Visible True, Checked False, empty Grouping and ImageKey, IsDefault False and
      ' Shortcut 0.
      Me.New(ID, Text, Enabled, Visible, Checked, Grouping, ImageKey, IsDefault, 0, ClickHandler)

    End Sub

    Public Sub New(ByVal ID As String, _
                   ByVal Text As String, _
                   ByVal Enabled As Boolean, _
                   ByVal Visible As Boolean, _
                   ByVal Checked As Boolean, _
                   ByVal Grouping As String, _
                   ByVal ImageKey As String, _
                   ByVal ClickHandler As EventHandler)

      Me.New(ID, Text, Enabled, Visible, Checked, Grouping, ImageKey, False, 0, ClickHandler)
    End Sub

    Public Sub New(ByVal ID As String, _
               ByVal Text As String, _
               ByVal Enabled As Boolean, _
               ByVal Visible As Boolean, _
               ByVal Checked As Boolean, _
               ByVal Grouping As String, _
               ByVal ClickHandler As EventHandler)

      Me.New(ID, Text, Enabled, Visible, Checked, Grouping, "", False, 0, ClickHandler)
    End Sub


    Public Sub New(ByVal ID As String, _
               ByVal Text As String, _
               ByVal Enabled As Boolean, _
               ByVal Visible As Boolean, _
               ByVal Checked As Boolean, _
               ByVal ClickHandler As EventHandler)

      Me.New(ID, Text, Enabled, Visible, Checked, "", "", False, 0, ClickHandler)
    End Sub

    Public Sub New(ByVal ID As String, _
          ByVal Text As String, _
          ByVal Enabled As Boolean, _
          ByVal Visible As Boolean, _
          ByVal ClickHandler As EventHandler)

      Me.New(ID, Text, Enabled, Visible, False, "", "", False, 0, ClickHandler)
    End Sub

    Public Sub New(ByVal ID As String, _
              ByVal Text As String, _
              ByVal Enabled As Boolean, _
              ByVal ClickHandler As EventHandler)

      Me.New(ID, Text, Enabled, True, False, "", "", False, 0, ClickHandler)
    End Sub

    Public Sub New(ByVal ID As String, _
            ByVal Text As String, _
            ByVal ClickHandler As EventHandler)

      Me.New(ID, Text, True, True, False, "", "", False, 0, ClickHandler)
    End Sub

    Public Sub New(ByVal ID As String, _
          ByVal ClickHandler As EventHandler)

      Me.New(ID, "", True, True, False, "", "", False, 0, ClickHandler)
    End Sub

#End Region

#Region " Serialization Methods "


    Public Shared Function Deserialize(ByVal stream As Stream) As BBCommand
      ' Binary overloads pair with Serialize(stream), which also uses a BinaryFormatter, so the
      ' same format is used in both directions.
      Return Deserialize(New BinaryFormatter, stream)
    End Function

    Public Shared Function Deserialize(ByVal formatter As IFormatter, ByVal stream As Stream) As BBCommand
      ' Any failure, including a stream that holds some other type and fails the cast, is rethrown
      ' as an EltelixException whose message is the type name plus the inner message.
      Try
        Dim obj = formatter.Deserialize(stream)
        Return CType(obj, BBCommand)
      Catch ex As Exception
        Dim Msg As String = "Unable to deserialize " & GetType(BBCommand).FullName
        Msg &= vbCrLf & ex.Message
        Throw New Exceptions.EltelixException(Msg, ex)
      End Try
    End Function

    Public Shared Function Deserialize(ByVal SOAPText As String) As BBCommand
      Dim ResultStream As New MemoryStream
      Dim sw As New StreamWriter(ResultStream)
      Try
        sw.Write(SOAPText)
        ' Flushing moves the written text into the MemoryStream, and rewinding to 0 lets the
        ' formatter read it from the start; without these steps the formatter would read an empty
        ' stream.
        sw.Flush()
        ResultStream.Position = 0
        Dim sf As IFormatter = New SoapFormatter
        Return Deserialize(sf, ResultStream)
      Catch ex As Exception
        ' Failures from the inner Deserialize arrive here already wrapped, so they are wrapped a
        ' second time.
        Throw New Exceptions.EltelixException("Unable to deserialize " & GetType(BBCommand).FullName, ex)
      Finally
        ResultStream.Close()
        sw.Close()
      End Try
    End Function

    Public Sub Serialize(ByVal stream As Stream)
      Serialize(New BinaryFormatter, stream)
    End Sub

    Public Sub Serialize(ByVal formatter As IFormatter, ByVal stream As Stream)
      ' Exceptions from the formatter are not wrapped here, unlike in the Deserialize overloads.
      formatter.Serialize(stream, Me)
    End Sub

    Public Function Serialize() As String
      Dim ResultStream As New MemoryStream
      Dim sf As New SoapFormatter
      ' Serialization runs outside the Try block, so its failures propagate unwrapped; only
      ' failures while reading the text back are wrapped.
      Serialize(sf, ResultStream)
      Dim sr As StreamReader = Nothing
      Try
        ' Rewind is required because serializing leaves the position at the end of the stream.
        ResultStream.Position = 0
        sr = New StreamReader(ResultStream)
        Return sr.ReadToEnd
      Catch ex As Exception
        Throw New Exceptions.EltelixException("Unable to serialize " & Me.GetType.FullName, ex)
      Finally
        If Not sr Is Nothing Then sr.Close()
        ResultStream.Close()
      End Try
    End Function

#End Region

#Region " Public Properties "


#Region " Shared "

    Public Property InfoText() As String
      Get
        ' A non-empty InfoText wins; otherwise the Text is used with every '&' removed, so "&Open"
        ' becomes "Open".
        If LocalProps.InfoText.Length > 0 Then Return LocalProps.InfoText
        ' Remove '&'
        Return Me.Text.Replace("&", "")
      End Get
      Set(ByVal Value As String)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.InfoText = Value
        SetProperties(np)
      End Set
    End Property

    Public Property ShortText() As String
      Get
        ' Tests for Nothing rather than for length, so an explicit empty ShortText is returned as
        ' is, while Nothing falls back to Text.
        If LocalProps.ShortText IsNot Nothing Then Return LocalProps.ShortText
        Return Me.Text
      End Get
      Set(ByVal Value As String)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.ShortText = Value
        SetProperties(np)
      End Set
    End Property

    Public Property ClickHandler() As EventHandler
      Get
        Return LocalProps.Handler
      End Get
      Set(ByVal Value As EventHandler)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.Handler = Value
        Me.SetProperties(np)
      End Set
    End Property

    Public Property Shortcut() As Shortcut
      Get
        Return LocalProps.Shortcut
      End Get
      Set(ByVal Value As Shortcut)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.Shortcut = Value
        Me.SetProperties(np)
      End Set
    End Property


    ''' <summary>
    ''' Read-only, because the ID is only ever set through the constructors or a properties object
    ''' passed to SetProperties.
    ''' </summary>
    Public ReadOnly Property ID() As String
      Get
        Return LocalProps.ID
      End Get
    End Property

    Public Property ImageKey() As String
      Get
        Return LocalProps.ImageKey
      End Get
      Set(ByVal Value As String)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.ImageKey = Value
        SetProperties(np)
      End Set
    End Property

    Public Property Enabled() As Boolean
      Get
        Return LocalProps.Enabled
      End Get
      Set(ByVal Value As Boolean)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.Enabled = Value
        SetProperties(np)
      End Set
    End Property

    Public Property IsDefault() As Boolean
      Get
        Return LocalProps.IsDefault
      End Get
      Set(ByVal Value As Boolean)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.IsDefault = Value
        SetProperties(np)
      End Set
    End Property

    Public Property Visible() As Boolean
      Get
        Return LocalProps.Visible
      End Get
      Set(ByVal Value As Boolean)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.Visible = Value
        SetProperties(np)
      End Set
    End Property

    Public Overridable Property Checked() As Boolean
      Get
        Return LocalProps.Checked
      End Get
      Set(ByVal Value As Boolean)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.Checked = Value
        SetProperties(np)
      End Set
    End Property

    Public Property Text() As String
      Get
        Return LocalProps.Text
      End Get
      Set(ByVal Value As String)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.Text = Value
        SetProperties(np)
      End Set
    End Property

    Public Property Grouping() As String
      Get
        ' The getter derives a qualified value that the setter never stores: with Grouping "File"
        ' and ID "Open" it returns "File.Open", while "File.Recent" contains a dot and comes back
        ' unchanged. Len treats Nothing as 0.
        If Len(LocalProps.Grouping) > 0 Then
          If LocalProps.Grouping.IndexOf(".") = -1 Then
            Return LocalProps.Grouping & "." & ID
          End If
        End If
        Return LocalProps.Grouping
      End Get
      Set(ByVal Value As String)
        Dim np As BBCommandProperties = LocalProps.Clone
        np.Grouping = Value
        SetProperties(np)
      End Set
    End Property


    Public Overridable Property SuspendNotifications() As Boolean
      Get
        Return mSuspendNotifications.Value
      End Get
      Set(ByVal Value As Boolean)
        ' The transition must be tested before assigning, because only a change of the effective
        ' value should snapshot or publish.
        Dim WillChange As Boolean = mSuspendNotifications.ValueWillCauseChange(Value)
        mSuspendNotifications.Value = Value
        If WillChange Then
          If mSuspendNotifications.Value Then
            'we are supressing notifications now and weren't before
            CachedProps = LocalProps.Clone
          Else
            'we just started allowing notifications
            If CachedProps IsNot Nothing Then
              ' By this point Value is already false, so InvokeStateChange is not blocked. Every
              ' change made while suspended is merged into one event from the snapshot to the
              ' current properties.
              InvokeStateChange(New BBCommandStateChangeArgs(CachedProps, LocalProps))
              CachedProps = Nothing
            End If
          End If
        End If
      End Set
    End Property

#End Region

#Region " Protected Friend "

    'accessible to this project if the BBCommand inherits off this class to manage state etc.
    Protected Friend Property Provider() As BBCommandProvider
      Get
        ' Not serialized (see mProvider).
        Return mProvider
      End Get
      Set(ByVal Value As BBCommandProvider)
        mProvider = Value
      End Set
    End Property

#End Region

    Protected Sub SetProperties(ByVal NewProps As BBCommandProperties)
      ' Old values are cloned before the swap. NewProps is stored without a clone, so callers must
      ' not change it afterwards; every setter passes a fresh clone for this reason.
      Dim OldProps As BBCommandProperties = LocalProps.Clone
      LocalProps = NewProps
      InvokeStateChange(New BBCommandStateChangeArgs(OldProps, NewProps))
    End Sub

#End Region

#Region " Public Methods and Functions "

    ''' <summary>
    ''' The handler runs synchronously with this command as sender. When a handler is set, the
    ''' result is True no matter what the handler does to ClkArgs.
    ''' </summary>
    Public Overridable Function InvokeClick() As Boolean
      Dim ClkArgs As New BBCommandClickArgs
      If Not ClickHandler Is Nothing Then
        ClickHandler.Invoke(Me, ClkArgs)
        Return True
      End If
      Return ClkArgs.ClickProcessed
    End Function

    Public Sub InvokeUpdate()
      RaiseEvent UpdateState(Me, New EventArgs)
    End Sub

    Public Sub InvokeStateChange(ByVal e As BBCommandStateChangeArgs)
      ' SuspendNotifications is read through the overridable property, so a subclass override also
      ' controls this gate.
      If Not SuspendNotifications Then
        If e.ChangesMade Then
          RaiseEvent StateChanged(Me, e)
        End If
      End If
    End Sub

    Friend Sub InvokeDetach(ByVal FromProvider As BBCommandProvider)
      ' Friend, so only code in this project can signal a detach.
      RaiseEvent OnDetach(Me, New BBCommandDetachArgs(FromProvider))
    End Sub


#End Region

  End Class

End Namespace
