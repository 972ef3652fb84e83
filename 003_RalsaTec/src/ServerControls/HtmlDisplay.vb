' Renders stored HTML by loading an HTML display user control at run time and adding it as this
' panel's child. StorageHTML and MergeData are copied into that child through IHtmlDisplayControl
' when children are created, so they must be set before then. In the designer, a placeholder label
' appears instead.
Imports RalsaTec.Interfaces.Parts
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace ServerControls
    Public Class HtmlDisplay
        Inherits Panel


#Region "Class Data"

        Private Const WRAPPER_CTL_ID As String = "HTMLDisplayControl1"

#End Region

#Region "Public Properties"

        Public Property DesignDisplay As Boolean
        Public Property StorageHTML As String
        Public Property MergeData As API.Merge.MergeData()


#End Region


#Region "Public Methods and Properties"

        ''' <summary>
        ''' Adds nothing to the base Panel.DataBind.
        ''' </summary>
        Public Overrides Sub DataBind()

            MyBase.DataBind()

        End Sub

#End Region

#Region "IScriptControl Members"

        Protected Overrides Sub CreateChildControls()
            If Me.DesignMode Then
                Dim oLabel As New Label
                oLabel.Text = "MIVOTRA HTML Display Control"
                Me.Controls.Add(oLabel)
            Else
                Dim oWrapperCtl As Control = Page.LoadControl("~/admin/html/HTMLDisplayControl.ascx")
                ' Adding UniqueID to the fixed prefix gives each instance's child a distinct ID
                ' when several displays share a page.
                oWrapperCtl.ID = WRAPPER_CTL_ID & Me.UniqueID

                ' The loaded control must implement IHtmlDisplayControl, or CType throws
                ' InvalidCastException.
                With CType(oWrapperCtl, IHtmlDisplayControl)
                    ' The inner control is always told it is not in page design mode at run time.
                    .PageDesignMode = False
                    ' Values are copied once here, so assigning a new StorageHTML or MergeData
                    ' after child creation does not reach the inner control.
                    .StorageHTML = Me.StorageHTML
                    .MergeData = Me.MergeData
                End With

                Me.Controls.Add(oWrapperCtl)
            End If

        End Sub

#End Region

    End Class
End Namespace
