''' <summary>
''' Base for single-choice gift filters. The item with id 0 means "no filtering", and only items
''' with id &gt; 0 make the filter active.
''' </summary>
Friend MustInherit Class ComboBoxFilter
    Inherits UserControl
    Implements IFilter, IGiftFilter

    'called upon to return true if the transaction should pass, false if not
    'some transaction passing may not make sense, in this case return true
    Public MustOverride Function Passes(ByVal trans As Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction) As Boolean Implements IGiftFilter.Passes
    Public MustOverride Function Passes(ByVal trans As Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction) As Boolean Implements IGiftFilter.Passes
    Public MustOverride Function Passes(ByVal trans As Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction) As Boolean Implements IGiftFilter.Passes


    'default label is the name of class with s on the end
    Friend MustOverride Function GetName() As String
    Public defaultOptionString As String
    Friend defaultOptionItem As ComboBoxItem ' has same string as string name with a zero id
    ''' <summary>
    ''' GetName is overridden and runs here before the derived class's own constructor, so it must
    ''' not rely on that class's fields. For example, "Fund" gives "All funds".
    ''' </summary>
    Public Sub New()
        MyBase.New()

        defaultOptionString = "All " & GetName().ToLower() & "s"
        defaultOptionItem = New ComboBoxItem(defaultOptionString, 0)
        selectedItem = defaultOptionItem
        InitializeComponent()
        ComboBoxLabel.Text = GetName()
        selectedItem = defaultOptionItem
    End Sub

    Public Sub Reset() Implements IFilter.Reset
        selectedItem = defaultOptionItem
    End Sub


    Public Event ReCount() Implements IFilter.ReCount

    'all of our filters will use the selected item to have the user decide which items should pass
    Public Property selectedItem As ComboBoxItem

    'list of all options
    Friend allOptionsList As New List(Of ComboBoxItem)
    Public ReadOnly Property allOptions As List(Of ComboBoxItem)
        Get
            Return allOptionsList
        End Get
    End Property
    'passes all options to filter
    Public Sub SetAllOptions(ByVal options As List(Of ComboBoxItem))
        ' If options is this same list, Clear empties it first and nothing is added back.
        Me.allOptions.Clear()
        Me.allOptions.AddRange(options)
        Me.Setup()
    End Sub
    'used by controller to determine if done filtering based on control
    'true if id > 0
    Public Function IsActive() As Boolean Implements IFilter.IsActive
        ' A Nothing selection or the id-0 default both count as inactive.
        Return selectedItem IsNot Nothing AndAlso selectedItem.id > 0
    End Function

    'call when options are set
    Public Sub Setup() Implements IFilter.Setup

        ' The default item is always first. If selectedItem is not among the items, the box shows
        ' no selection and Save falls back to the default.
        ComboBoxOptions.Items.Clear()
        ComboBoxOptions.Items.Add(defaultOptionItem)
        For Each aco As ComboBoxItem In allOptions
            ComboBoxOptions.Items.Add(aco)
        Next
        ComboBoxOptions.SelectedItem = selectedItem
    End Sub
    'button save clicked
    Public Sub Save() Implements IFilter.Save
        ' An empty selection is stored as the default, so selectedItem is never Nothing after
        ' Save.
        selectedItem = CType(ComboBoxOptions.SelectedItem, ComboBoxItem)
        If selectedItem Is Nothing Then selectedItem = defaultOptionItem
    End Sub
    Friend Sub RefreshComboBox()
        ' Assigning two different DisplayMember values makes the box refresh the text it shows for
        ' each item.
        ComboBoxOptions.DisplayMember = ""
        ComboBoxOptions.DisplayMember = "aoeu"
    End Sub

    Private Sub AdjustWidthComboBox_DropDown(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBoxOptions.DropDown
        Dim senderComboBox As ComboBox = CType(sender, ComboBox)
        Dim width As Integer = senderComboBox.DropDownWidth
        Dim font As Font = senderComboBox.Font
        ' Checks if a scrollbar will be displayed.
        ' If yes, then gets its width to adjust the size of the drop down list.
        Dim vertScrollBarWidth As Integer
        If senderComboBox.Items.Count > senderComboBox.MaxDropDownItems Then
            vertScrollBarWidth = SystemInformation.VerticalScrollBarWidth
        Else
            vertScrollBarWidth = 0
        End If

        ' Loop through list items and check size of each items.
        ' set the width of the drop down list to the width of the largest item name.
        Dim newWidth As Integer
        For Each s As Object In senderComboBox.Items
            ' Every item must be a ComboBoxItem or this cast throws. For example, 120 px of text
            ' plus 30 plus a 17 px scrollbar (more than 20 items) gives 167. The width only grows
            ' from DropDownWidth.
            newWidth = TextRenderer.MeasureText(CType(s, ComboBoxItem).name, font).Width + 30 + vertScrollBarWidth
            If width < newWidth Then
                width = newWidth
            End If
        Next
        senderComboBox.DropDownWidth = width
    End Sub

#Region "Gift, Giftbatch, Registrant trans"
    ''' <summary>
    ''' Tests against the unsaved on-screen choice, then restores the saved one. Unlike Save, a
    ''' Nothing choice is passed on as is.
    ''' </summary>
    Public Function PassesTemp(ByVal g As Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction) As Boolean Implements IGiftFilter.PassesTemp
        Dim s As ComboBoxItem = selectedItem
        selectedItem = CType(ComboBoxOptions.SelectedItem, ComboBoxItem)
        Dim res As Boolean = Passes(g)
        selectedItem = s
        Return res
    End Function
    Public Function PassesTemp(ByVal r As Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction) As Boolean Implements IGiftFilter.PassesTemp
        Dim s As ComboBoxItem = selectedItem
        selectedItem = CType(ComboBoxOptions.SelectedItem, ComboBoxItem)
        Dim res As Boolean = Passes(r)
        selectedItem = s
        Return res
    End Function
    Public Function PassesTemp(ByVal r As Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction) As Boolean Implements IGiftFilter.PassesTemp
        Dim s As ComboBoxItem = selectedItem
        selectedItem = CType(ComboBoxOptions.SelectedItem, ComboBoxItem)
        Dim res As Boolean = Passes(r)
        selectedItem = s
        Return res
    End Function
#End Region
    ''' <summary>
    ''' Setup's own selection change raises this too.
    ''' </summary>
    Private Sub SelectionChange() Handles ComboBoxOptions.SelectedIndexChanged
        RaiseEvent ReCount()
    End Sub

End Class
