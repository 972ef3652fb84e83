' Holds one page of a panel dialog: the Panel it wraps plus a title, description, image and two
' flags for showing the top and bottom bands. BBPanelDialog creates one per added panel. When that
' panel becomes the selected page, BBPanelDialog copies these values onto its own labels, picture
' box and bands.
Option Explicit On 
Option Strict On

Namespace Dialogs
Public Class BBDialogPanel

#Region "Declarations"

    Private mPanel As System.Windows.Forms.Panel
    Private msTitle As String
    Private msDescription As String
    Private mImage As Image
    ''' <summary>
    ''' Both bands default to shown, so a page keeps the standard header and button strip unless a
    ''' caller clears these.
    ''' </summary>
    Private mbShowTopPanel As Boolean = True
    Private mbShowBottomPanel As Boolean = True

#End Region

#Region "Constructors / Destructors"

    ''' <summary>
    ''' The wrapped Panel is also the key BBPanelDialog compares by reference when it searches,
    ''' removes or looks up pages.
    ''' </summary>
    Public Sub New(Panel As Panel)
        Me.Panel = Panel
    End Sub

#End Region

#Region "Properties"
    Public Property ShowTopPanel() As Boolean
        Get
            Return mbShowTopPanel
        End Get
        Set(ByVal Value As Boolean)
            mbShowTopPanel = Value
        End Set
    End Property
    Public Property ShowBottomPanel() As Boolean
        Get
            Return mbShowBottomPanel
        End Get
        Set(ByVal Value As Boolean)
            mbShowBottomPanel = Value
        End Set
    End Property

    Public Property Panel() As System.Windows.Forms.Panel
        Get
            Return mPanel
        End Get
        Set(ByVal Value As System.Windows.Forms.Panel)
            mPanel = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing title, description or image leaves the dialog's current text or picture
    ''' in place when this page is selected, so the previous page's values carry over.
    ''' </summary>
    Public Property Title() As String
        Get
            Return msTitle
        End Get
        Set(ByVal Value As String)
            msTitle = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return mImage
        End Get
        Set(ByVal Value As Image)
            mImage = Value
        End Set
    End Property

#End Region

End Class
End Namespace
