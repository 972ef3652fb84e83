Imports RalsaTec.Interfaces.Parts
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ServerControls
    <ToolboxData("<{0}:FileTypesSelector runat=server></{0}:FileTypesSelector>")> _
    Public Class FileTypesSelector
        Inherits ServerControlBase
        Implements IFileTypesSelector

        ''' <summary>
        ''' WrapperControl looks the child up by this same value, so changing the ID given at
        ''' creation without changing the lookup makes WrapperControl return Nothing.
        ''' </summary>
        Private Const WRAPPER_CTL_ID As String = "FileTypesSelectorWrapper1"

        Protected Overrides ReadOnly Property CallBackFunctionName As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' WrapperControl triggers this through EnsureChildControls, so the first property access
        ''' loads the .ascx.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            ' In the designer a label is shown instead of loading the .ascx. No wrapper exists
            ' then, so WrapperControl returns Nothing.
            If Me.DesignMode Then
                Dim oLabel As New Label
                oLabel.Text = "File Types Selector"
                Me.Controls.Add(oLabel)
            Else
                Dim oWrapperCtl As Control = Utility.SharedUtilities.HostPage(Me).LoadControl("~/admin/DocUpload/FileTypesSelector.ascx")
                oWrapperCtl.ID = WRAPPER_CTL_ID
                Me.Controls.Add(oWrapperCtl)
            End If
        End Sub

        Private ReadOnly Property WrapperControl As IFileTypesSelector
            Get
                ' No reference is cached, so every access runs FindControl again.
                EnsureChildControls()
                ' The loaded control must implement IFileTypesSelector; the Control result is
                ' converted to it at run time.
                Return FindControl(WRAPPER_CTL_ID)
            End Get
        End Property

#Region "Public Properties"

        Public Overrides ReadOnly Property CallBackArgument As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' In the designer the getter returns Nothing and the setter drops the value, because only
        ''' the label exists there.
        ''' </summary>
        Public Property SelectedTypes As Generic.Dictionary(Of String, String) Implements IFileTypesSelector.SelectedTypes
            Get
                If WrapperControl Is Nothing Then Return Nothing
                Return WrapperControl.SelectedTypes
            End Get
            Set(value As Generic.Dictionary(Of String, String))
                If WrapperControl IsNot Nothing Then WrapperControl.SelectedTypes = value
            End Set
        End Property

#End Region

    End Class
End Namespace
