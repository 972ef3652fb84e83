Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports RalsaTec.Parts
Imports RalsaTec.ServerControls

''' <summary>A part editor holding 003's server controls.</summary>
Public Class ExampleEditor
    Inherits CustomPartEditorBase

    ''' <summary>
    ''' The editor's children are all created here, in the constructor, with fixed IDs and values,
    ''' so they exist before ExamplePage adds the editor to its form and calls Initialize.
    ''' </summary>
    Public Sub New()
        AppRelativeVirtualPath = "~/ExampleEditor.ascx"
        ' PageID 12 has to be a key in the names dictionary given to ExamplePage, because
        ' SitePages.GetName indexes that dictionary directly; Program passes {12, "Home"}.
        Controls.Add(New PageLink With {.ID = "homeLink", .PageID = 12, .CanDelete = True, .Required = True})
        Controls.Add(New QueryPicker With {.ID = "donors", .QueryId = 7, .QueryName = "Donors 2024", .QueryType = 1, .CanDelete = True, .AllRecordsText = "All records"})
        Controls.Add(New UserModalPart With {.ID = "modal", .Title = "Edit profile", .UseExtJs = False,
            .ContentTemplate = New CompiledTemplateBuilder(Sub(c) c.Controls.Add(New LiteralControl("<p>Profile</p>"))),
            .DialogTemplate = New CompiledTemplateBuilder(Sub(c) c.Controls.Add(New LiteralControl("<input name=""city"" />")))})
        ' The template goes in first: setting Title builds the children, and a template set later is not used.
        Controls.Add(New UserPagePart With {.ID = "pagePart",
            .ContentTemplate = New CompiledTemplateBuilder(Sub(c) c.Controls.Add(New LiteralControl("<p>Welcome</p>"))), .Title = "My page"})
        Controls.Add(New ImageSelectButton With {.ID = "pickImage", .Text = "Image...", .SelectedImageId = 42})
        Controls.Add(New PartSelectButton With {.ID = "pickPart", .Text = "Part...", .FilterByPartType = 3})
        ' If the button asks SiteNavigation.GetPartEditURL for its script with no callback or
        ' context, PartId 5 and PartTypeId 3 give "ApiEditPart(5,3,null,'');".
        Controls.Add(New PartEditButton With {.ID = "editPart", .Text = "Edit part", .PartId = 5, .PartTypeId = 3})
    End Sub
End Class

''' <summary>The host's page: a form with the part editor, initialized with the part host.</summary>
Public Class ExamplePage
    Inherits Page
    ''' <summary>
    ''' Page id to page name, passed on to SiteApi and from there to SitePages.
    ''' </summary>
    Private ReadOnly _pageNames As Dictionary(Of Integer, String)

    Public Sub New(pageNames As Dictionary(Of Integer, String))
        _pageNames = pageNames
        AppRelativeVirtualPath = "~/page.aspx"
    End Sub

    ''' <summary>
    ''' The HtmlHead must be in the tree, because Page.Header stays Nothing without one.
    ''' SitePage.AddStylesheet adds its link tags to Page.Header and would fail on Nothing.
    ''' </summary>
    Protected Overrides Sub OnInit(e As EventArgs)
        MyBase.OnInit(e)
        Controls.Add(New LiteralControl("<html>"))
        Controls.Add(New HtmlHead())
        Controls.Add(New LiteralControl("<body>"))
        Dim form As New HtmlForm With {.ID = "form1"}
        Controls.Add(form)
        Controls.Add(New LiteralControl("</body></html>"))
        Dim editor As New ExampleEditor With {.ID = "part1"}
        ' The ScriptManager is added to the form ahead of the editor: ASP.NET AJAX needs it inside
        ' a server form before any control that uses it.
        form.Controls.Add(New ScriptManager())
        form.Controls.Add(editor)
        ' Initialize runs only after the editor is in the form. The host's API wraps this same
        ' page, so stylesheets and page names resolve against it.
        editor.Initialize(New SiteHost(New SiteApi(Me, _pageNames)))
    End Sub
End Class
