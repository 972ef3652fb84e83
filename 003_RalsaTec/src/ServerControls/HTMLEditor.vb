Imports RalsaTec.Interfaces.Parts
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace ServerControls
    ''' <summary>
    ''' Wraps ~/admin/HTMLEditorControlWrapper.ascx. The loaded control must implement
    ''' IHTMLEditorControl and also expose a DisableAutoFieldValidation member.
    ''' </summary>
    <ToolboxData("<{0}:HTMLEditor runat=server></{0}:HTMLEditor>")> _
    Public Class HTMLEditor
        Inherits ServerControlBase
        Implements IHTMLEditorControl
        Private Const WRAPPER_CTL_ID As String = "HTMLEditorControlWrapper1"
        ''' <summary>
        ''' Defaults to False. CreateChildControls reads it once, so later changes do not reach an
        ''' existing child.
        ''' </summary>
        Private _DisableAutoFieldValidation As Boolean = False
        ''' <summary>
        ''' This control returns empty values for both callback members and does its work through
        ''' the child.
        ''' </summary>
        Protected Overrides ReadOnly Property CallBackFunctionName As String
            Get
                Return ""
            End Get
        End Property

        Protected Overrides Sub CreateChildControls()
            ' In the designer a label is shown instead, and WrapperControl returns Nothing there.
            If Me.DesignMode Then
                Dim oLabel As New Label
                oLabel.Text = "MIVOTRA HTML Editor"
                Me.Controls.Add(oLabel)
            Else
                ' The .ascx is loaded through the host page only outside the designer. The label
                ' branch above gives no control with WRAPPER_CTL_ID.
                Dim oWrapperCtl As Control = Utility.SharedUtilities.HostPage(Me).LoadControl("~/admin/HTMLEditorControlWrapper.ascx")
                oWrapperCtl.ID = WRAPPER_CTL_ID
                ' This value is copied once at creation through late binding. Any forwarded
                ' property access creates the children first, so DisableAutoFieldValidation must
                ' be set before any other property, for example in markup, to take effect.
                CObj(oWrapperCtl).DisableAutoFieldValidation = DisableAutoFieldValidation
                ' The late-bound flag is set before this Add, so the child already has it when it
                ' catches up on Init and the stages that follow.
                Me.Controls.Add(oWrapperCtl)
                ' Only this outer element is stretched to full width. The editor's height goes to
                ' the inner control through Height.
                Style.Add(HtmlTextWriterStyle.Width, "100%")
            End If
        End Sub

        Private ReadOnly Property WrapperControl As IHTMLEditorControl
            Get
                ' No reference is cached, so each access runs FindControl again. The getters below
                ' call this property twice, doing the lookup twice per read.
                EnsureChildControls()
                ' FindControl's Control result is converted to IHTMLEditorControl at run time.
                Return FindControl(WRAPPER_CTL_ID)
            End Get
        End Property

        Public Property FieldListProvider As Object() Implements IHTMLEditorControl.FieldListProvider
            Get
                ' Every member below guards against a missing child. In the designer, reads return
                ' defaults and writes are dropped.
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.FieldListProvider
            End Get
            Set(value As Object())
                If WrapperControl IsNot Nothing Then WrapperControl.FieldListProvider = value
            End Set
        End Property

        Public Property LayoutMode As Boolean Implements IHTMLEditorControl.LayoutMode
            Get
                ' Returning Nothing from a Boolean property yields False. For example, in the
                ' designer LayoutMode reads False, and CSSID and FeaturesMode read 0.
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.LayoutMode
            End Get
            Set(value As Boolean)
                If WrapperControl IsNot Nothing Then WrapperControl.LayoutMode = value
            End Set
        End Property

        Public Property StorageHTML As String Implements IHTMLEditorControl.StorageHTML
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.StorageHTML
            End Get
            Set(value As String)
                If WrapperControl IsNot Nothing Then WrapperControl.StorageHTML = value
            End Set
        End Property

        Public Property EmailMode As Boolean Implements IHTMLEditorControl.EmailMode
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.EmailMode
            End Get
            Set(value As Boolean)
                If WrapperControl IsNot Nothing Then WrapperControl.EmailMode = value
            End Set
        End Property

        Public Property SkinVariant As String Implements IHTMLEditorControl.SkinVariant
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.SkinVariant
            End Get
            Set(value As String)
                If WrapperControl IsNot Nothing Then WrapperControl.SkinVariant = value
            End Set
        End Property

        Public Property CSSID As Integer Implements IHTMLEditorControl.CSSID
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.CSSID
            End Get
            Set(value As Integer)
                If WrapperControl IsNot Nothing Then WrapperControl.CSSID = value
            End Set
        End Property

        Public Property FeaturesMode As Integer Implements IHTMLEditorControl.FeaturesMode
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.FeaturesMode
            End Get
            Set(value As Integer)
                If WrapperControl IsNot Nothing Then WrapperControl.FeaturesMode = value
            End Set
        End Property

        Public Sub ValidateFields() Implements IHTMLEditorControl.ValidateFields
            ' In the designer no validation runs, and the call returns without effect.
            If WrapperControl IsNot Nothing Then WrapperControl.ValidateFields()
        End Sub

        Public Overrides ReadOnly Property CallBackArgument As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' This is stored locally rather than forwarded, because it is read while the children are
        ''' being created.
        ''' </summary>
        Public Property DisableAutoFieldValidation As Boolean
            Get
                ' This returns the local copy, not the child's value. After creation the two can
                ' differ if this property is set late.
                Return _DisableAutoFieldValidation
            End Get
            Set(value As Boolean)
                _DisableAutoFieldValidation = value
            End Set
        End Property

        ''' <summary>
        ''' Height is kept on the inner editor, not in this control's own style, and reading it also
        ''' creates the child controls.
        ''' </summary>
        Public Overrides Property Height As Unit Implements IHTMLEditorControl.Height
            Get
                ' Returning Nothing from a Unit property yields the default Unit value. In the
                ' designer, reads of Height therefore get that default instead of a size.
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.Height
            End Get
            Set(value As Unit)
                If WrapperControl IsNot Nothing Then WrapperControl.Height = value
            End Set
        End Property

        ''' <summary>
        ''' The merge field object is handed to the child. In the designer, reads return Nothing.
        ''' </summary>
        Public Property CustomMergeFields As API.Merge.MergeFields Implements IHTMLEditorControl.CustomMergeFields
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.CustomMergeFields
            End Get
            Set(value As API.Merge.MergeFields)
                If WrapperControl IsNot Nothing Then WrapperControl.CustomMergeFields = value
            End Set
        End Property

        Public Property MergeFields As Interfaces.EMergeFields Implements IHTMLEditorControl.MergeFields
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.MergeFields
            End Get
            Set(value As Interfaces.EMergeFields)
                If WrapperControl IsNot Nothing Then WrapperControl.MergeFields = value
            End Set
        End Property

        ''' <summary>
        ''' This is read-only and reports what the child finds. In the designer it returns Nothing.
        ''' </summary>
        Public ReadOnly Property MergeFieldsInContent As API.Merge.MergeFields Implements IHTMLEditorControl.MergeFieldsInContent
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.MergeFieldsInContent
            End Get
        End Property

        ''' <summary>
        ''' This is forwarded like the other flags. In the designer it reads False, because of the
        ''' Nothing guard.
        ''' </summary>
        Public Property SimplePageLinks As Boolean Implements IHTMLEditorControl.SimplePageLinks
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.SimplePageLinks
            End Get
            Set(value As Boolean)
                If WrapperControl IsNot Nothing Then WrapperControl.SimplePageLinks = value
            End Set
        End Property
    End Class
End Namespace
