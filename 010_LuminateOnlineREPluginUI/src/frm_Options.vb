' Builds an options dialog where a navigation tree on the left lists option pages and the selected
' page's user control fills the right-hand container. OnLoad runs LocalInit, which lays out the
' containers and calls SetupOptions, SetupNavigation and DefineOptions to fill the tree and record
' the first link as the current page. Selection handlers check the page being left and swap the
' visible control, and OK saves every page that was ever created. Plugin must be set before the
' form loads, and Options and SessionContext should be too, because pages copy all three when they
' are first created. When more than one user is current, every page is shown disabled and only
' Close remains.
Imports System.ComponentModel
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.WebServices.Adapter.RE
Imports Eltelix.CoreUI
Imports Eltelix.CoreUI.Controls
Imports BBCoreUI = Eltelix.CoreUI
Imports System.Reflection
<CLSCompliant(False)> Partial Public Class frm_Options
   Inherits System.Windows.Forms.Form


#Region "Class and Form Declarations"
   ''' <summary>
   ''' Session context returned by SessionContext, copied into each page control and passed to the
   ''' About form.
   ''' </summary>
   Private moSC As IBBSessionContext

   ' Note: using via the property is not appropriate given the plugin's lack of session while WE Extensions are not loaded in.
   Private mStringLocalizer As RELibA.CStringLocalizer

   Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      ' One localizer per form, handed to each page when it is created and released in OnClosing.
      mStringLocalizer = New RELibA.CStringLocalizer

      'The Initializing Custom Code for this is in LocalInit Below
   End Sub

#End Region

    ''' <summary>
    ''' Must be assigned before the form loads, because DefineOptions and CheckForAllowUpdate
    ''' dereference it without a Nothing check.
    ''' </summary>
    Private mPlugin As Plugin
    Property Plugin As Plugin
        Get
            Return mPlugin
        End Get
        Set(value As Plugin)
            mPlugin = value
        End Set
    End Property

    ''' <summary>
    ''' Handed by reference to every page control at creation and to the About form, so pages read
    ''' and write this same object.
    ''' </summary>
    Private mOptions As Eltelix.WebServices.Adapter.RE.LO.Options
    Property Options As Eltelix.WebServices.Adapter.RE.LO.Options
        Get
            Return mOptions
        End Get
        Set(value As Eltelix.WebServices.Adapter.RE.LO.Options)
            mOptions = value
        End Set
    End Property

    Property SessionContext As IBBSessionContext
      Get
         SessionContext = moSC
      End Get
      Set(ByVal Value As IBBSessionContext)

         moSC = Value
      End Set
   End Property

   ''' <summary>
   ''' Lets ConfigLink add its page controls to the right-hand group box, and is Nothing until
   ''' LocalInit has run.
   ''' </summary>
   ReadOnly Property OptionContainer As Control
      Get
         OptionContainer = Me.OptionsContainer
      End Get
   End Property

   ReadOnly Property StringLocalizer As RELibA.CStringLocalizer
      Get
         StringLocalizer = mStringLocalizer
      End Get
   End Property

   ''' <summary>
   ''' Runs from OnLoad rather than the constructor. The Bottom button bar and the Left tree are
   ''' added before the Fill options box, so WinForms docks them first and the options box takes the
   ''' remaining space.
   ''' </summary>
   Protected Sub LocalInit()
      MainContainer = New BBSizeGroup
      NavTreeContainer = New BBGroupBox
      OptionsContainer = New BBGroupBox
      ButtonContainer = New BBGroupBox
      ' All form layour completed now
      SuspendLayout()
      Me.Visible = False

      ' Scale Main Window 
      Me.DockPadding.All = 3
      Me.TabIndex = 0
      Me.TabStop = True

      With MainContainer
         .Location = New Point(0, 0)
         .Dock = DockStyle.Fill
         .BackColor = SystemColors.Control
         .ChildGap = 3
         .TabIndex = 0
         .TabStop = True

         ' Now Sized Explicitly - but allow for option bar to move with buttons
         With ButtonContainer
            .UseThemePart = DrawingResources.BBThemeMgr.EThemePart.OptionsBar
            .UseThemeClass = DrawingResources.BBThemeMgr.EThemeClass.OptionsBar
            .Name = "ButtonContainer"
            .Size = New Size(175, 40)
            .Dock = DockStyle.Bottom
            .DockPadding.All = 1
            .ChildGap = 1
            .TabIndex = 4
            .BackColor = SystemColors.Control
            .ForeColor = SystemColors.WindowText

            With pnl_Buttons
               .Dock = DockStyle.Fill
               .BackColor = SystemColors.Control
               .TabIndex = 5
            End With

            .Controls.Add(pnl_Buttons)

         End With
         .Controls.Add(ButtonContainer)

         ' Left Navigation Container
         With NavTreeContainer

            .UseThemePart = DrawingResources.BBThemeMgr.EThemePart.OptionsBar
            .UseThemeClass = DrawingResources.BBThemeMgr.EThemeClass.OptionsBar
            .Name = "NavTreeContainer"
            .Size = New Size(180, 250)
            .Dock = DockStyle.Left
            .TabIndex = 1
            .BackColor = SystemColors.Window
            ' SetupOptions returns the configured tree, and its Self is what gets parented into
            ' the navigation box.
            With SetupOptions()
               .Dock = DockStyle.Fill
               NavTreeContainer.Controls.Add(.Self)
            End With
         End With
         .Controls.Add(NavTreeContainer)

         ' Options Container
         With OptionsContainer
            .UseThemePart = DrawingResources.BBThemeMgr.EThemePart.OptionsBar
            .UseThemeClass = DrawingResources.BBThemeMgr.EThemeClass.OptionsBar
            .Dock = DockStyle.Fill
            .Name = "OptionsContainer"
            .BackColor = SystemColors.Window
            .DockPadding.All = 2
            .ChildGap = 1
            .ForeColor = SystemColors.WindowText
            .TabIndex = 3
         End With
         .Controls.Add(OptionsContainer)
         .ResumeLayout()
         .Visible = True
      End With
      Me.Controls.Add(MainContainer)

      ' To Help Avoid resize issues set OK/Cancel to Anchor Only  to right
      btn_OK.Anchor = AnchorStyles.Right
      btn_Cancel.Anchor = AnchorStyles.Right
      ' Taken after the layout is built, so the user cannot shrink the window below its opening
      ' size.
      Me.MinimumSize = Me.Size

   End Sub

   Private MainContainer As BBSizeGroup
   Private NavTreeContainer As BBGroupBox
   Private OptionsContainer As BBGroupBox
   Private ButtonContainer As BBGroupBox

   ''' <summary>
   ''' Attached in OnLoad after the first layout. It pins the bar's height at 40 while docking
   ''' changes its width, so resizing the form to 600 wide leaves the bar at 600 by 40.
   ''' </summary>
   Private Sub ButtonContainerResize(ByVal sender As Object, ByVal e As EventArgs)
      ' Enforce fixed height of 40
      If sender IsNot Nothing Then
         With CType(sender, BBGroupBox)
            .Size = New Size(.Size.Width, 40)
         End With
      End If

   End Sub

   ''' <summary>
   ''' Right-aligns Cancel 8 pixels inside the bar's right edge and places OK 8 pixels to its left.
   ''' For example, with a 400-wide bar and 75-wide buttons, Cancel lands at x 317 and OK at 234. It
   ''' runs once, and later resizes rely on the right anchors.
   ''' </summary>
   Private Sub PositionButtons()
      ' Position Buttons For Now  
      With btn_Cancel
         .Location = New Point(ButtonContainer.Size.Width - .Size.Width - 8, .Location.Y)
      End With
      With btn_OK
         .Location = New Point(btn_Cancel.Location.X - .Size.Width - 8, .Location.Y)
      End With
   End Sub

#Region " Form Level Attributes and Constructors "
   Private mNavTree As BBTreeView
   ''' <summary>
   ''' Creates the tree and keeps it in mNavTree, which the selection handlers, OnClosing and OK all
   ''' walk.
   ''' </summary>
   Private Function SetupOptions() As BBTreeView
      mNavTree = New BBTreeView
      With mNavTree
         .Dock = DockStyle.Fill
         With .Columns
            .Caption = "Options"
            .CaptionAlign = StringAlignment.Center
            .CaptionFont = New Font("Tahoma", 8.25!, FontStyle.Bold)
         End With
         .BackColor = SystemColors.Window
         .ForeColor = SystemColors.WindowText
         .FullRowSelect = True
         .BorderStyle = BorderStyle.Fixed3D
         .ShowRootLines = False
         .HideSelection = True
         .Name = "NavTree"
         .TabIndex = 2
         .Visible = True
         .ShowRootLines = False
         .ShowLines = False
         .MinItemHeight = 20
         .Width = 240

         ' Records the first page link as current before selecting it, so BeforeSelect and
         ' CheckForAllowUpdate already have a link to work with.
         mCurrentLink = SetupNavigation(mNavTree)
         .SelectedNode = mCurrentLink
      End With
      Return Me.mNavTree

   End Function
   '
   Friend Function SetupNavigation(ByVal oTree As BBCoreUI.Controls.BBTreeView) As ConfigLink
      With oTree
         .BeginUpdate()

         .Nodes.Clear()
         Dim Root As New BBCoreUI.Controls.BBTreeView.BBTreeNode
         With Root
            .Nodes.AddRange(DefineOptions())
            If .FirstNode IsNot Nothing Then
               .FirstNode.ExpandState = BBCoreUI.Controls.BBTreeView.BBTreeNode.BBTreeNodeExpandState.expanded
            End If
            .ExpandState = BBCoreUI.Controls.BBTreeView.BBTreeNode.BBTreeNodeExpandState.expanded
            oTree.RootNode = .Self
         End With
         .EndUpdate()
         AddHandler .AfterCollapse, AddressOf NavTree_AfterCollapse
         AddHandler .MouseDown, AddressOf NavTree_MouseDown
         AddHandler .AfterSelect, AddressOf NavTree_AfterSelect
         AddHandler .BeforeSelect, AddressOf NavTree_BeforeSelect
         Return Root.FirstNode
      End With
   End Function
   '
   Private Sub NavTree_AfterCollapse(ByVal sender As Object, ByVal args As BBCoreUI.Controls.BBTreeView.BBTreeViewEventArgs)
      ' Update parent or validate highlighted still visible
      Dim oCurrSelect As BBCoreUI.Controls.BBTreeView.BBTreeNode = mNavTree.SelectedNode
      ' When a collapse hides the selected node, this climbs to the nearest ancestor that is still
      ' visible.
      While oCurrSelect IsNot Nothing AndAlso oCurrSelect.IsHidden
         oCurrSelect = oCurrSelect.Parent
      End While
      '
      If (oCurrSelect IsNot Nothing) AndAlso (Not oCurrSelect.IsRoot) Then
         oCurrSelect.Selected = True
      End If
   End Sub
   '
   Private Sub NavTree_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
      ' A right-click only scrolls the clicked node into view and leaves the selection unchanged.
      If e.Button = MouseButtons.Right Then
         Dim oNode As BBCoreUI.Controls.BBTreeView.BBTreeNode = mNavTree.GetNodeAt(New Point(e.X, e.Y))
         If (oNode IsNot Nothing) AndAlso (oNode IsNot mNavTree.SelectedNode) Then
            oNode.EnsureVisible(True)
         End If
      End If
   End Sub
   '
   Private Sub NavTree_BeforeSelect(ByVal sender As Object, ByVal args As BBCoreUI.Controls.BBTreeView.BBTreeViewCancelEventArgs)
      ' double check old not same as new before saving
      If (mCurrentLink IsNot Nothing) AndAlso mCurrentLink.IsControlCreated AndAlso CType(DirectCast(args, BBCoreUI.Controls.BBTreeView.BBTreeViewEventArgs).Node, ConfigLink).LinkType <> mCurrentLink.LinkType Then
         args.Cancel = mCurrentLink.DisplayControl(False).IsInvalid
      End If
   End Sub
   '
   Private Sub NavTree_AfterSelect(ByVal sender As Object, ByVal args As BBCoreUI.Controls.BBTreeView.BBTreeViewEventArgs)
      ' Repaints the tree before SetActiveContent, which may have to create a page control.
      If mNavTree.AutoRedraw Then
         mNavTree.Update()
      End If
      SetActiveContent(args.Node)
      args.Node.ExpandState = BBCoreUI.Controls.BBTreeView.BBTreeNode.BBTreeNodeExpandState.expanded
   End Sub

   ''' <summary>
   ''' Hides the old page, creating its control first if it was never built, then makes the new link
   ''' current and shows it disabled when the options are locked.
   ''' </summary>
   Private Sub SetActiveContent(ByVal oNode As ConfigLink)
      If mCurrentLink IsNot Nothing Then
         mCurrentLink.DisplayControl(False).Visible = False
      End If
      ' set new value
      mCurrentLink = oNode
      mCurrentLink.DisplayControl(True, mbOptionsLocked)
   End Sub


   Private mCurrentLink As ConfigLink
#End Region

#Region " Tailor RE Window Instance "
   ''' <summary>
   ''' LocalInit must run before PositionButtons reads the button sizes. CheckForAllowUpdate needs
   ''' mCurrentLink from SetupOptions, and the resize handler is attached last so the initial layout
   ''' does not trigger it.
   ''' </summary>
   Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
      LocalInit()
      Me.ResumeLayout(True)
      Me.Visible = True
      Me.Update()
      ' fix the Buttons Location
      PositionButtons()
      CheckForAllowUpdate()
      AddHandler ButtonContainer.Resize, AddressOf ButtonContainerResize
   End Sub
   Private mbOptionsLocked As Boolean
   ''' <summary>
   ''' With more than one current user, the plugin's lock message is shown, Cancel becomes Close, OK
   ''' is hidden and the current page is redisplayed disabled. SetActiveContent later passes
   ''' mbOptionsLocked to every other page.
   ''' </summary>
   Private Sub CheckForAllowUpdate()
      If Me.Plugin.GetCurrentUserCount > 1 Then
         mbOptionsLocked = True
         Me.Plugin.ShowOptionsLockedMessage()
         Me.btn_Cancel.Text = "Close"
         btn_OK.Visible = False
         mCurrentLink.DisplayControl(True, mbOptionsLocked)
      End If
   End Sub
#End Region



   ''' <summary>
   ''' Sets the tree order of the pages, and the Tools page is added only for users with supervisor
   ''' rights. Tools reuses the Configuration link type.
   ''' </summary>
   Private Function DefineOptions() As ConfigLink()
      Dim options As New List(Of ConfigLink)

      options.Add(New ConfigLink(ConfigOptions.ServiceURL, "Constituent Merge Connection", "ctl_Url", Me))
      options.Add(New ConfigLink(ConfigOptions.Signup, "New Constituents", "ctl_Signup", Me))
        options.Add(New ConfigLink(ConfigOptions.Addresses, "Addresses", "ctl_Addresses", Me))
        options.Add(New ConfigLink(ConfigOptions.ConstituentMatching, "Constituent Matching", "ctl_ConstitMatching", Me))
      options.Add(New ConfigLink(ConfigOptions.AutomaticProcessing, "Automatic Processing", "ctl_AutomaticProcessing", Me))
      options.Add(New ConfigLink(ConfigOptions.TransactionLog, "Transaction logging", "ctl_TransactionLog", Me))
      options.Add(New ConfigLink(ConfigOptions.Configuration, "Settings", "ctl_Configuration", Me))
      If Plugin.SessionContext.Security.HasSuperVisorRights(Plugin.SessionContext.CurrentUserID) Then
         options.Add(New ConfigLink(ConfigOptions.Configuration, "Tools", "ctl_Tools", Me))
      End If

      Return options.ToArray()
   End Function

   ''' <summary>
   ''' Identifies each page, and BeforeSelect compares these values to decide whether to validate.
   ''' </summary>
   Friend Enum ConfigOptions
        ServiceURL = 1
        Signup = 2
        ConstituentMatching = 3
        Addresses = 4
        AutomaticProcessing = 5
        TransactionLog = 6
        Configuration = 7
    Settings = 8
End Enum

   ''' <summary>
   ''' Tree node that owns one option page and creates its control only the first time it is needed.
   ''' </summary>
   Friend Class ConfigLink
      Inherits BBCoreUI.Controls.BBTreeView.BBTreeNode

      Private m_iLinkType As ConfigOptions
      Public Sub New(ByVal iLinkType As ConfigOptions, ByVal sCaption As String, ByVal sCtlClass As String, ByVal Parent As frm_Options)

         Me.ImageKey = "CRYSTAL BALL BLUE"
         m_iLinkType = iLinkType
         Me.Text = sCaption
         mCtlClass = sCtlClass
         mParentForm = Parent
      End Sub
    Public ReadOnly Property LinkType As ConfigOptions
      Get
        LinkType = m_iLinkType
      End Get
    End Property

      Private mCtlClass As String
      Private mUserControl As ctlPluginOptionBase
      Private mParentForm As frm_Options

      ''' <summary>
      ''' On first use, builds the type name from the calling assembly's name plus the class name,
      ''' for example the assembly name followed by ".ctl_Url". With a Nothing assembly name,
      ''' Activator searches the executing assembly. The new control gets the form's shared objects
      ''' and is added hidden. It is returned whether or not it is shown, so DisplayControl(False)
      ''' is how callers reach the control without displaying it.
      ''' </summary>
      Public Function DisplayControl(ByVal bMakeVisible As Boolean, Optional ByVal bLocked As Boolean = False) As ctlPluginOptionBase

         ' if not created then do
         If mUserControl Is Nothing Then
            Dim classname As String = Assembly.GetCallingAssembly().GetName().Name
            mUserControl = Activator.CreateInstance(Nothing, classname & "." & mCtlClass).Unwrap()

            With mUserControl
               .Plugin = mParentForm.Plugin
               .Options = mParentForm.Options
               .SessionContext = mParentForm.SessionContext
               .StringLocalizer = mParentForm.StringLocalizer
               .Dock = DockStyle.Fill
               .Visible = False
               mParentForm.OptionContainer.Controls.Add(mUserControl)
            End With
         End If
         If bMakeVisible Then
            mUserControl.Visible = True
            mUserControl.Enabled = Not bLocked
            mUserControl.Update()
         End If
         Return mUserControl
      End Function

      ''' <summary>
      ''' Lets callers skip pages that were never visited, so those pages are not created just to be
      ''' saved or closed down.
      ''' </summary>
      Public ReadOnly Property IsControlCreated() As Boolean
         Get
            Return Not (mUserControl Is Nothing)
         End Get
      End Property


   End Class

   ''' <summary>
   ''' Calls Closedown on each page control that was created, then drops the localizer reference.
   ''' </summary>
   Protected Overrides Sub OnClosing(e As CancelEventArgs)
      MyBase.OnClosing(e)

      Dim oNode As BBCoreUI.Controls.BBTreeView.BBTreeNode
      For Each oNode In mNavTree.Nodes
         If CType(oNode, ConfigLink).IsControlCreated Then CType(oNode, ConfigLink).DisplayControl(False).Closedown()
      Next
      If mStringLocalizer IsNot Nothing Then
         mStringLocalizer = Nothing
      End If
   End Sub

   ''' <summary>
   ''' Saves only when there is no current page or it is not invalid. It then calls Save on every
   ''' created page, sets DialogResult to OK and closes. If the current page is invalid, the dialog
   ''' stays open.
   ''' </summary>
   Private Sub btn_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_OK.Click
      Dim oNode As BBCoreUI.Controls.BBTreeView.BBTreeNode
      If (mCurrentLink Is Nothing) OrElse (Not mCurrentLink.IsControlCreated) OrElse (Not mCurrentLink.DisplayControl(False).IsInvalid) Then
         For Each oNode In mNavTree.Nodes
            If CType(oNode, ConfigLink).IsControlCreated Then CType(oNode, ConfigLink).DisplayControl(False).Save()
         Next
         Me.DialogResult = System.Windows.Forms.DialogResult.OK
         Me.Close()
      End If
   End Sub

   Private Sub lnk_About_Click(sender As Object, e As EventArgs) Handles lnk_About.Click

      ' The Using block disposes the About form once its modal display returns.
      Using myAboutForm = New AboutForm(SessionContext, Options, Plugin.IsHosted)
         myAboutForm.ShowDialog()
      End Using


   End Sub

   Private Function BuildVersion(ByVal v) As String
      Return String.Concat(v.Major, ".", v.Minor, ".", v.Build, ".", v.Revision)
   End Function

End Class
