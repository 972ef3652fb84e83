Imports RalsaTec.Interfaces.Parts
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace ServerControls
    ''' <summary>
    ''' Wraps ~/admin/DocUpload/ctlFileUploader.ascx, which must implement IFileUploadControl. File
    ''' details such as name, size and contents are read from that control.
    ''' </summary>
    <ToolboxData("<{0}:FileUpload runat=server></{0}:FileUpload>")> _
    Public Class FileUpload
        Inherits ServerControlBase
        Implements IFileUploadControl

        ''' <summary>
        ''' WrapperControl finds the child through this value, so the ID set here and the lookup
        ''' must match.
        ''' </summary>
        Private Const WRAPPER_CTL_ID As String = "FileUploadWrapper1"
        ''' <summary>
        ''' Caches the child found by ID so later accesses skip FindControl.
        ''' </summary>
        Private _WrapperControl As IFileUploadControl

        Protected Overrides ReadOnly Property CallBackFunctionName As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' No design-mode branch exists here, so the .ascx is loaded wherever children are created.
        ''' </summary>
        Protected Overrides Sub CreateChildControls()
            Dim oWrapperCtl As Control = Utility.SharedUtilities.HostPage(Me).LoadControl("~/admin/DocUpload/ctlFileUploader.ascx")
            oWrapperCtl.ID = WRAPPER_CTL_ID
            ' Adding the child makes it catch up on the life-cycle stages this control has already
            ' passed, and it keeps the ID given just above.
            Me.Controls.Add(oWrapperCtl)
        End Sub

        ''' <summary>
        ''' Each access ensures the child exists before the cached lookup, so setting a property
        ''' from markup creates the uploader at that point.
        ''' </summary>
        Private ReadOnly Property WrapperControl As IFileUploadControl
            Get
                EnsureChildControls()
                ' The cache is filled only after EnsureChildControls. If the child controls are
                ' ever re-created, this field still points at the first instance.
                If _WrapperControl Is Nothing Then
                    ' FindControl returns a Control, and assigning it to this field converts it to
                    ' IFileUploadControl at run time. A child without that interface throws
                    ' InvalidCastException here. If the lookup returns Nothing, the field stays
                    ' Nothing and the next access tries the lookup again.
                    _WrapperControl = FindControl(WRAPPER_CTL_ID)
                End If
                Return _WrapperControl
            End Get
        End Property

#Region "Public Properties"

        Public Overrides ReadOnly Property CallBackArgument As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' No Nothing check is made on WrapperControl in this class, so every forwarded member
        ''' needs the child to have been found.
        ''' </summary>
        Public Property AllowedFileExtensions As List(Of String) Implements IFileUploadControl.AllowedFileExtensions
            Get
                Return WrapperControl.AllowedFileExtensions
            End Get
            Set(value As List(Of String))
                WrapperControl.AllowedFileExtensions = value
            End Set
        End Property

        Public Property AllowedMimeTypes As String Implements IFileUploadControl.AllowedMimeTypes
            Get
                Return WrapperControl.AllowedMimeTypes
            End Get
            Set(value As String)
                WrapperControl.AllowedMimeTypes = value
            End Set
        End Property

        Public Sub ClearControls() Implements IFileUploadControl.ClearControls

        End Sub

        Public Property ClientOnChangeFunction As String Implements IFileUploadControl.ClientOnChangeFunction
            Get
                Return WrapperControl.ClientOnChangeFunction
            End Get
            Set(value As String)
                WrapperControl.ClientOnChangeFunction = value
            End Set
        End Property

        ''' <summary>
        ''' The read-only file members, from Contents down to Name, return what the child currently
        ''' holds. This control computes none of them itself.
        ''' </summary>
        Public ReadOnly Property Contents As Byte() Implements IFileUploadControl.Contents
            Get
                Return WrapperControl.Contents
            End Get
        End Property

        Public ReadOnly Property ContentType As String Implements IFileUploadControl.ContentType
            Get
                Return WrapperControl.ContentType
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IFileUploadControl.Description
            Get
                Return WrapperControl.Description
            End Get
        End Property

        Public ReadOnly Property Dirty As Boolean Implements IFileUploadControl.Dirty
            Get
                Return WrapperControl.Dirty
            End Get
        End Property

        Public ReadOnly Property FileName As String Implements IFileUploadControl.FileName
            Get
                Return WrapperControl.FileName
            End Get
        End Property

        Public ReadOnly Property FilePath As String Implements IFileUploadControl.FilePath
            Get
                Return WrapperControl.FilePath
            End Get
        End Property

        Public ReadOnly Property FileSize As Integer Implements IFileUploadControl.FileSize
            Get
                Return WrapperControl.FileSize
            End Get
        End Property

        ''' <summary>
        ''' GetFileDetails returns nothing here. Any details it gathers are read afterwards through
        ''' the child's own members.
        ''' </summary>
        Public Sub GetFileDetails() Implements IFileUploadControl.GetFileDetails
            WrapperControl.GetFileDetails()
        End Sub

        Public Property MaxFileSize As Integer Implements IFileUploadControl.MaxFileSize
            Get
                ' The limit is read from the child.
                Return WrapperControl.MaxFileSize
            End Get
            Set(value As Integer)
            End Set
        End Property

        Public ReadOnly Property Name As String Implements IFileUploadControl.Name
            Get
                Return WrapperControl.Name
            End Get
        End Property

        Public Property RequireDescription As Boolean Implements IFileUploadControl.RequireDescription
            Get
                Return WrapperControl.RequireDescription
            End Get
            Set(value As Boolean)
                WrapperControl.RequireDescription = value
            End Set
        End Property

        Public Property RequireName As Boolean Implements IFileUploadControl.RequireName
            Get
                Return WrapperControl.RequireName
            End Get
            Set(value As Boolean)
                WrapperControl.RequireName = value
            End Set
        End Property

        ''' <summary>
        ''' Both captions are passed to the child in the same order they arrive, name text first and
        ''' file text second.
        ''' </summary>
        Public Sub SetCaptions(NameText As String, FileText As String) Implements IFileUploadControl.SetCaptions
            WrapperControl.SetCaptions(NameText, FileText)
        End Sub

        ''' <summary>
        ''' Name and Desc go to the child as given. This control does not check them for empty or
        ''' Nothing values.
        ''' </summary>
        Public Sub SetControls(Name As String, Desc As String) Implements IFileUploadControl.SetControls
            WrapperControl.SetControls(Name, Desc)
        End Sub

        Public Sub SetStyle(CaptionStyle As String, TextStyle As String) Implements IFileUploadControl.SetStyle
            WrapperControl.SetStyle(CaptionStyle, TextStyle)
        End Sub

        ''' <summary>
        ''' The flag goes straight to the child, which decides how the uploader changes when
        ''' ForUpdate is True or False.
        ''' </summary>
        Public Sub SetupUpdateMode(ForUpdate As Boolean) Implements IFileUploadControl.SetupUpdateMode
            WrapperControl.SetupUpdateMode(ForUpdate)
        End Sub

        Public Property ShowDescription As Boolean Implements IFileUploadControl.ShowDescription
            Get
                Return WrapperControl.ShowDescription
            End Get
            Set(value As Boolean)
                WrapperControl.ShowDescription = value
            End Set
        End Property

        Public Property ShowName As Boolean Implements IFileUploadControl.ShowName
            Get
                Return WrapperControl.ShowName
            End Get
            Set(value As Boolean)
                WrapperControl.ShowName = value
            End Set
        End Property

        ''' <summary>
        ''' The group name is stored in the child. Reading it returns the child's value.
        ''' </summary>
        Public Property ValidationGroup As String Implements IFileUploadControl.ValidationGroup
            Get
                Return WrapperControl.ValidationGroup
            End Get
            Set(value As String)
                WrapperControl.ValidationGroup = value
            End Set
        End Property

#End Region

    End Class
End Namespace
