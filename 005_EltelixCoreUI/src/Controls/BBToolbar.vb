' Hosts toolbar buttons held in a BBToolbarItemCollection and shows them as its child controls,
' using the inherited layout. The collection's events drive the control list: each inserted item
' gets the toolbar's button size and tooltip setting before it is added, and removed or cleared
' items leave the control list. BeginUpdate and EndUpdate switch deferred layout on every button,
' so they are meant to be used in pairs. The background comes from an attached main menu's handler
' when there is one, otherwise from a theme part of the chosen class; theme changes also work out
' the bottom inset used as padding.
Option Explicit On
Option Strict On

Imports System
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Drawing
Imports System.Windows.Forms

Imports Eltelix.CoreUI.Controls
Imports Eltelix.CoreUI.DrawingResources
Imports Eltelix.CoreUI.BBComHandlers

Namespace Controls

<Serializable()> _
Public Class BBToolbar


  ''' <summary>
  ''' Created on first use by Buttons; WithEvents ties its Friend events to the handlers below.
  ''' </summary>
  Private WithEvents _Buttons As BBToolbarItemCollection

  ''' <summary>
  ''' Starts true; BeginUpdate sets it false and EndUpdate sets it true.
  ''' </summary>
  Private _Update As New Eltelix.Core.BBCommands.NestedBoolean(True)
  Private _DeferLayout As Boolean
  ''' <summary>
  ''' The height is applied to every button, and the width becomes each button's minimum width.
  ''' </summary>
  Private _ButtonSize As Size = New Size(24, 22)
  Private _ShowTips As Boolean = True
  Private _TipBtn As BBToolbarItem

  Public Property ShowTooltips() As Boolean
    Get
      Return _ShowTips
    End Get
    Set(ByVal Value As Boolean)
      Dim btn As BBToolbarItem
      ' Pushed to every existing button; buttons added later get it in _Buttons_InsertItem.
      If (_ShowTips <> Value) Then
        _ShowTips = Value
        For Each btn In Buttons
          btn.AutoDisplayTip = _ShowTips
        Next
      End If
    End Set
  End Property

  Public ReadOnly Property Buttons() As BBToolbarItemCollection
    Get
      If _Buttons Is Nothing Then
        _Buttons = New BBToolbarItemCollection
      End If
      Return _Buttons
    End Get
  End Property

  Public Sub BeginUpdate()
    Dim btn As BBToolbarItem

    ' Buttons switch to deferred layout only when the flag reports that this call changes it;
    ' otherwise only the flag is set and the buttons are left alone.
    If _Update.ValueWillCauseChange(False) Then
      _Update.Value = False
      For Each btn In Buttons
        btn.DeferLayout = True
      Next
    Else
      _Update.Value = False
    End If

  End Sub

  Public Sub EndUpdate()
    Dim btn As BBToolbarItem

    ' Mirror of BeginUpdate: buttons resume layout only on the call that changes the flag.
    If _Update.ValueWillCauseChange(True) Then
      _Update.Value = True
      For Each btn In Buttons
        btn.DeferLayout = False
      Next
    Else
      _Update.Value = True
    End If

  End Sub

  Public Property ButtonSize() As Size
    Get
      Return _ButtonSize
    End Get
    Set(ByVal Value As Size)
      Dim Button As BBToolbarItem
      ' Applies the new size to existing buttons; later buttons get it when inserted.
      If Not (_ButtonSize.Equals(Value)) Then
        _ButtonSize = Value
        For Each Button In Buttons
          Button.Height = _ButtonSize.Height
          Button.MinWidth = _ButtonSize.Width
        Next
      End If
    End Set
  End Property

  Public Sub New()
    InitializeComponent()
  End Sub 'New

#Region "Properties - Public"

  Private mMainMenu As BBComMainMenu
  Public Property MainMenu() As BBComMainMenu
    Get
      Return mMainMenu
    End Get
    Set(ByVal Value As BBComMainMenu)
      ' Unhooks the old menu's handler only if it still points at this toolbar, and hooks the new
      ' one only if its handler has no toolbar yet, so a handler already serving another toolbar
      ' keeps it.
      If Not (mMainMenu Is Value) Then
        If Not (mMainMenu Is Nothing) Then
          If Not (mMainMenu.Handler.Toolbar Is Nothing) Then
            If mMainMenu.Handler.Toolbar Is Me Then
              mMainMenu.Handler.Toolbar = Nothing
            End If
          End If
        End If
        mMainMenu = Value
        If Not (mMainMenu Is Nothing) Then
          If mMainMenu.Handler.Toolbar Is Nothing Then
            mMainMenu.Handler.Toolbar = Me
          End If
        End If
        InvokeThemeChanged()
      End If
    End Set
  End Property

  Private mUseThemesForClass As Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass
  Public Property UseThemesForClass() As Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass
    Get
      Return mUseThemesForClass
    End Get
    Set(ByVal Value As Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass)
      If Not (mUseThemesForClass.Equals(Value)) Then
        mUseThemesForClass = Value
        ' A theme refresh is requested only while a theme class other than None is chosen.
        If UseThemesForClass <> Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None Then
          InvokeThemeChanged()
        End If
      End If
    End Set
  End Property

  Private mUseThemePart As Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemePart
  Public Property ThemePartToUse() As Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemePart
    Get
      Return mUseThemePart
    End Get
    Set(ByVal Value As Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemePart)
      If Not (mUseThemePart.Equals(Value)) Then
        mUseThemePart = Value
        If UseThemesForClass <> Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None Then
          InvokeThemeChanged()
        End If
      End If
    End Set
  End Property
#End Region

#Region "BBComtoolbar"

  Private Sub _Buttons_ClearItems(ByVal sender As Object, ByVal args As EventArgs) Handles _Buttons.ClearItems

    ' Raised before the collection empties, so Buttons still lists every item here. Each one is
    ' hidden and removed, and a failure is ignored so the rest still go; suspending layout batches
    ' the removals.
    SuspendLayout()
    ' Clear out all controls from toolbar.

    Dim btn As BBToolbarItem
    For Each btn In Buttons
      Try
        btn.Visible = False
        Controls.Remove(btn)
      Catch
      End Try
    Next

    ResumeLayout()

  End Sub

  Private Sub _Buttons_InsertItem(ByVal sender As Object, ByVal args As BBToolbarItemCollection.BBToolbarItemColArgs) Handles _Buttons.InsertItem
    SuspendLayout()

    Try

      With args.Item

        ' Size and tooltip are set before Controls.Add so the button joins already sized; a
        ' failure before Add is swallowed and leaves the item out of the control list.
        .Height = ButtonSize.Height
        .MinWidth = _ButtonSize.Width

        .doAutoSize()
        .AutoDisplayTip = ShowTooltips

      End With

      Controls.Add(args.Item)

    Catch ex As Exception

    End Try

    ResumeLayout()

  End Sub

  Private Sub _Buttons_RemoveItem(ByVal sender As Object, ByVal args As BBToolbarItemCollection.BBToolbarItemColArgs) Handles _Buttons.RemoveItem
    Try
      ' Raised before the item leaves the collection, so the control goes first.
      Controls.Remove(args.Item)
    Catch ex As Exception
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Re-entrancy guard for calcLayout; it is reset in Finally so an exception cannot leave layout
  ''' blocked.
  ''' </summary>
  Private mInLayout As Boolean

  Protected Friend Overrides Sub calcLayout()

    If IsDisposedControl(Me) Then Exit Sub

    If mInLayout = True Then Exit Sub

    mInLayout = True
    Try

      If Controls.Count <= 0 Then
        ' With no buttons the toolbar hides itself through MyBase.SetVisibleCore, bypassing the
        ' override, so mbuserhidden is unchanged and the toolbar shows again once buttons return.
        ' The parent re-lays out to reclaim the space.
        MyBase.SetVisibleCore(False)
        If Not (Parent Is Nothing) Then
          Parent.PerformLayout()
        End If
      Else
        ' When the client area is narrower than one button, neither layout nor visibility changes.
        If (Me.ClientSize.Width >= ButtonSize.Width) Then

          If Not (mbuserhidden) Then
            MyBase.SetVisibleCore(True)
          End If

          If Not (MainMenu Is Nothing) Then

            SuspendLayout()

            ' mThemeClient is built in OnThemesChanged with left, top and right at 0, so at most
            ' the bottom padding is non-zero.
            DockPadding.Left = mThemeClient.X
            DockPadding.Top = mThemeClient.Y
            DockPadding.Right = mThemeClient.Right
            DockPadding.Bottom = mThemeClient.Bottom

            MyBase.calcLayout()

            ResumeLayout()

          Else
            MyBase.calcLayout()
          End If

        End If
      End If
    Finally
      mInLayout = False
    End Try
  End Sub

  Private mbuserhidden As Boolean

  ''' <summary>
  ''' Records the requested visibility; calcLayout's own hiding calls the base method directly, so
  ''' only other callers change this flag.
  ''' </summary>
  Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
    mbuserhidden = Not value
    MyBase.SetVisibleCore(value)
  End Sub

  Private moTheme As BBThemeMgr

  ''' <summary>
  ''' A main menu takes precedence: its handler paints over the base background, given the clip and
  ''' the toolbar's origin in screen coordinates. Otherwise the kept theme draws its part in the
  ''' Normal state, and the part object is disposed after each paint.
  ''' </summary>
  Protected Friend Overrides Sub RenderBackground(ByVal gr As System.Drawing.Graphics, ByVal rClip As System.Drawing.Rectangle, ByVal bCaching As Boolean)
    MyBase.RenderBackground(gr, rClip, bCaching)
    If Not (mMainMenu Is Nothing) Then
      mMainMenu.Handler.RenderToolbarBG(gr, rClip, PointToScreen(Point.Empty))
    ElseIf Not (moTheme Is Nothing) Then
      Dim r As System.Drawing.Rectangle = BGBrushRectangle
      Dim Theme As BBThemeMgr.ThemePartWithState = moTheme(gr, r, CInt(ThemePartToUse), BBThemeMgr.EGenericThemePartStates.Normal, rClip)

      If Theme.FillBackground() Then
      End If

      Theme.Dispose()
      Theme = Nothing
    End If

  End Sub

  Protected Overrides Sub OnThemesChanged(ByVal e As System.Windows.Forms.PaintEventArgs)

    ' The old theme is always released first; a new one is kept only if the chosen part is defined
    ' in the Normal state, and is disposed otherwise.
    If Not (moTheme Is Nothing) Then
      moTheme.Dispose()
    End If
    moTheme = Nothing

    If Me.UseThemesForClass <> Eltelix.CoreUI.DrawingResources.BBThemeMgr.EThemeClass.None Then
      With New BBThemeMgr(Me.Handle, Me.UseThemesForClass)
        If .IsPartDefined(Me.ThemePartToUse, BBThemeMgr.EGenericThemePartStates.Normal) Then
          moTheme = .Self()
        Else
          .Dispose()
        End If
      End With
    End If

    If Not (mMainMenu Is Nothing) Then
      If Not (mMainMenu.Handler.ReBarTheme Is Nothing) Then
        Dim r As Rectangle = BGBrushRectangle
        With mMainMenu.Handler.ReBarTheme(e.Graphics, r, BBThemeMgr.EThemePart.RebarBorder)
          r = .ClientRect()
          ' FromLTRB(0, 0, 0, b) gives a rectangle whose only non-zero edge is Bottom = b, the gap
          ' between the background's bottom and the rebar border's client bottom. Example: a
          ' background bottom of 30 and a client bottom of 27 give a bottom padding of 3 in
          ' calcLayout.
          mThemeClient = System.Drawing.Rectangle.FromLTRB(0, 0, 0, BGBrushRectangle.Bottom - r.Bottom)
          .Dispose()
        End With
      End If
    End If

    ' Relayout applies the new padding.
    PerformLayout()

    MyBase.OnThemesChanged(e)

  End Sub

  Protected Overrides Sub OnReleaseThemes(ByVal e As System.EventArgs)
    ' Drops the kept theme part so nothing holds it after release.
    If Not (moTheme Is Nothing) Then
      moTheme.Dispose()
    End If
    moTheme = Nothing

  End Sub

  Private mThemeClient As Rectangle

  Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
    If IsDisposedControl(Me) Then Exit Sub
    Dim l As Integer = Me.Height
    MyBase.SetBoundsCore(x, y, width, height, specified)

    ' Only a height change asks the menu handler to redraw the menu bar.
    If Me.Height <> l Then
      If Not (mMainMenu Is Nothing) Then
        mMainMenu.Handler.RedrawMenuBar(True)
      End If
    End If

  End Sub

  ''' <summary>
  ''' True when the base reports a size-based background or when a main menu is attached.
  ''' </summary>
  Protected Friend Overrides Function HasSizeBasedBackGround() As Boolean
    If Not (MyBase.HasSizeBasedBackGround()) Then
      If (mMainMenu Is Nothing) Then
        Return False
      End If
    End If
    Return True
  End Function

End Class 'BBToolbar

End Namespace
