Imports RalsaTec.API.Merge
Imports RalsaTec.Interfaces
Imports RalsaTec.Interfaces.Parts
Imports RalsaTec.ServerControls
Imports Eltelix.Web.Content.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ServerControls
    ''' <summary>
    ''' Wraps ~/admin/Email/EmailEditorControl.ascx. The loaded control must implement both
    ''' IEmailEditorControl and IEmailEditorControl2, since members forward through one or the
    ''' other.
    ''' </summary>
    <ToolboxData("<{0}:EmailEditor runat=server></{0}:EmailEditor>")> _
    Public Class EmailEditor
        Inherits ServerControlBase
        Implements IEmailEditorControl, IEmailEditorControl2

        Private mMergeField As EMergeFields = EMergeFields.None
        ''' <summary>
        ''' Prefix for the child's ID only. CreateChildControls appends this control's UniqueID to
        ''' it, so the child never carries this constant alone.
        ''' </summary>
        Private Const WRAPPER_CTL_ID As String = "EmailEditorControlWrapper1"
        ''' <summary>
        ''' Holds the loaded .ascx once CreateChildControls has run, and is Nothing before that.
        ''' WrapperControl and WrapperControl2 both cast this one reference, so every forwarded
        ''' member reaches the same child.
        ''' </summary>
        Private mWrapperCtl As Control

#Region "Protected Methods and Properties"

        ''' <summary>
        ''' All behaviour here is forwarded to the child, and both callback members return empty
        ''' strings.
        ''' </summary>
        Protected Overrides ReadOnly Property CallBackFunctionName As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' ASP.NET calls this only while ChildControlsCreated is False. Because of that, the .ascx
        ''' is loaded once per control, however many properties are touched.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            ' The cast throws InvalidCastException at load if the control does not implement
            ' IEmailEditorControl.
            Dim oWrapperCtl As Control = CType(Utility.SharedUtilities.HostPage(Me).LoadControl("~/admin/Email/EmailEditorControl.ascx"), IEmailEditorControl)
            ' Adding the UniqueID keeps IDs distinct when several editors share a page. For
            ' example, UniqueID "ctl00$Main$Editor1" gives
            ' "EmailEditorControlWrapper1ctl00_Main_Editor1".
            oWrapperCtl.ID = WRAPPER_CTL_ID & Me.UniqueID.Replace("$", "_")
            ' Adding the child to Controls makes it catch up on the life-cycle stages this control
            ' has already passed, such as Init and Load. Setting its ID before this step means the
            ' ID is in place before the child joins the tree.
            Me.Controls.Add(oWrapperCtl)
            mWrapperCtl = oWrapperCtl
            ' This must follow the assignment above, since WrapperControl returns that child. Its
            ' EnsureChildControls call does not re-enter while creation is under way. Every newly
            ' created editor starts with DisplayOptions set to True.
            Me.WrapperControl.DisplayOptions = True
        End Sub

        ''' <summary>
        ''' Each access ensures the child exists, so properties set from markup or early in the life
        ''' cycle create the inner control at that moment.
        ''' </summary>
        Private ReadOnly Property WrapperControl As IEmailEditorControl
            Get
                ' EnsureChildControls does nothing once the children exist, so repeated property
                ' reads and writes cost only the cast that follows.
                EnsureChildControls()
                ' The child is kept from CreateChildControls, so it is found even if this
                ' control's naming container changes afterwards.
                Return CType(mWrapperCtl, IEmailEditorControl)
            End Get
        End Property

        ''' <summary>
        ''' This is the same child as WrapperControl, viewed through IEmailEditorControl2. A child
        ''' without that interface fails only when one of those members is used.
        ''' </summary>
        Private ReadOnly Property WrapperControl2 As IEmailEditorControl2
            Get
                EnsureChildControls()
                ' The same stored child is cast again on every access. No separate field is kept
                ' for the second interface.
                Return CType(mWrapperCtl, IEmailEditorControl2)
            End Get
        End Property

#End Region

#Region "Public Properties"

        Public Overrides ReadOnly Property CallBackArgument As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' This property and all those below keep no copy in this control. Each get or set goes
        ''' straight to the child, so a value lasts only as long as the child's own state holds it.
        ''' </summary>
        Public Property EmailTypeID As Enumerations.EmailType Implements IEmailEditorControl.EmailTypeID
            Get
                Return WrapperControl.EmailTypeID
            End Get
            Set(value As Enumerations.EmailType)
                WrapperControl.EmailTypeID = value
            End Set
        End Property

        Public Property TemplateID As Integer Implements IEmailEditorControl.TemplateID
            Get
                Return WrapperControl.TemplateID
            End Get
            Set(value As Integer)
                WrapperControl.TemplateID = value
            End Set
        End Property

        ''' <summary>
        ''' The Obsolete attribute only warns callers when they compile. At run time the value is
        ''' still passed to the child, and what the child does with it decides whether it has any
        ''' effect.
        ''' </summary>
        <Obsolete("Setting this property is ignored. Alternative is to use the MergeFields property to select the merge fields to include.")> _
        Public Property FieldListProviders As Object() Implements IEmailEditorControl.FieldListProviders
            Get
                Return WrapperControl.FieldListProviders
            End Get
            Set(value As Object())
                WrapperControl.FieldListProviders = value
            End Set
        End Property

        ''' <summary>
        ''' CreateChildControls sets this to True. When markup sets it to False, the set first
        ''' triggers child creation, which writes True, and then the False is written. The markup
        ''' value therefore wins.
        ''' </summary>
        Public Property DisplayOptions As Boolean Implements IEmailEditorControl.DisplayOptions
            Get
                Return WrapperControl.DisplayOptions
            End Get
            Set(value As Boolean)
                WrapperControl.DisplayOptions = value
            End Set
        End Property

        ''' <summary>
        ''' Save returns the child's Integer result unchanged. This control adds no checks or side
        ''' effects of its own.
        ''' </summary>
        Public Function Save() As Integer Implements IEmailEditorControl.Save
            Return WrapperControl.Save
        End Function

        ''' <summary>
        ''' The child's String result is returned as it is. Callers read any validation outcome from
        ''' that string, not from an exception raised here.
        ''' </summary>
        Public Function ValidateFields() As String Implements IEmailEditorControl.ValidateFields
            Return WrapperControl.ValidateFields
        End Function

        Public Property CustomMergeFields As MergeFields Implements IEmailEditorControl.CustomMergeFields
            Get
                Return WrapperControl.CustomMergeFields
            End Get
            Set(value As MergeFields)
                WrapperControl.CustomMergeFields = value
            End Set
        End Property

        ''' <summary>
        ''' The merge field selection is held by the child. Reading it back returns whatever the
        ''' child now reports, not a value cached in this control.
        ''' </summary>
        Public Property MergeFields As EMergeFields Implements IEmailEditorControl.MergeFields
            Get
                Return WrapperControl.MergeFields
            End Get
            Set(value As EMergeFields)
                WrapperControl.MergeFields = value
            End Set
        End Property

        ''' <summary>
        ''' Reset is passed to the child only. The ID and the parent link set in CreateChildControls
        ''' stay as they are.
        ''' </summary>
        Public Sub Reset() Implements IEmailEditorControl.Reset
            WrapperControl.Reset()
        End Sub

        Public Property StorageHTML As String Implements IEmailEditorControl.StorageHTML
            Get
                Return WrapperControl.StorageHTML
            End Get
            Set(value As String)
                WrapperControl.StorageHTML = value
            End Set
        End Property

        Public Property EmailName As String Implements IEmailEditorControl.EmailName
            Get
                Return WrapperControl.EmailName
            End Get
            Set(value As String)
                WrapperControl.EmailName = value
            End Set
        End Property

        Public Property EmailSubject As String Implements IEmailEditorControl.EmailSubject
            Get
                Return WrapperControl.EmailSubject
            End Get
            Set(value As String)
                WrapperControl.EmailSubject = value
            End Set
        End Property

        ''' <summary>
        ''' The FAF properties forward their values unchanged. The client ID strings are not
        ''' converted from server IDs here, so callers must pass IDs as they appear in the rendered
        ''' page.
        ''' </summary>
        Public Property FAFMode As Boolean Implements IEmailEditorControl.FAFMode
            Get
                Return WrapperControl.FAFMode
            End Get
            Set(value As Boolean)
                WrapperControl.FAFMode = value
            End Set
        End Property

        Public Property FAFRecipientListClientID As String Implements IEmailEditorControl.FAFRecipientListClientID
            Get
                Return WrapperControl.FAFRecipientListClientID
            End Get
            Set(value As String)
                WrapperControl.FAFRecipientListClientID = value
            End Set
        End Property

        Public Property FAFRecipientTestListClientID As String Implements IEmailEditorControl.FAFRecipientTestListClientID
            Get
                Return WrapperControl.FAFRecipientTestListClientID
            End Get
            Set(value As String)
                WrapperControl.FAFRecipientTestListClientID = value
            End Set
        End Property

        ''' <summary>
        ''' The members from here on go through WrapperControl2. The earlier members keep working
        ''' even with a child that implements only IEmailEditorControl.
        ''' </summary>
        Public Property HideMoreOptions As Boolean Implements IEmailEditorControl2.HideMoreOptions
            Get
                Return WrapperControl2.HideMoreOptions
            End Get
            Set(value As Boolean)
                WrapperControl2.HideMoreOptions = value
            End Set
        End Property

        Public Property HideNameField As Boolean Implements IEmailEditorControl2.HideNameField
            Get
                Return WrapperControl2.HideNameField
            End Get
            Set(value As Boolean)
                WrapperControl2.HideNameField = value
            End Set
        End Property

        ''' <summary>
        ''' The Integer is forwarded with no range check here, so any value the child accepts is
        ''' allowed.
        ''' </summary>
        Public Property FeaturesMode As Integer Implements IEmailEditorControl2.FeaturesMode
            Get
                Return WrapperControl2.FeaturesMode
            End Get
            Set(value As Integer)
                WrapperControl2.FeaturesMode = value
            End Set
        End Property

        Public Property SimplePageLinks As Boolean Implements IEmailEditorControl2.SimplePageLinks
            Get
                Return WrapperControl2.SimplePageLinks
            End Get
            Set(value As Boolean)
                WrapperControl2.SimplePageLinks = value
            End Set
        End Property


        ''' <summary>
        ''' The flag is passed through unchanged. This control does no rebinding of its own before
        ''' or after the call.
        ''' </summary>
        Public Sub ResetTemplateEditor(RebindFormControls As Boolean) Implements IEmailEditorControl2.ResetTemplateEditor
            WrapperControl2.ResetTemplateEditor(RebindFormControls)
        End Sub

#End Region

    End Class
End Namespace
