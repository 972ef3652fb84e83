' Builds three alternative tool strips at run time, one each for search, update and profile work,
' plus a status strip. It also attaches or detaches the event handlers behind those strips and
' behind several option, check box, tab and search controls. RenderToolStrip creates every item,
' gives it a name, size, caption and image, groups the items into their strips, docks all three
' strips hidden at the top of pnl_Top, and adds the status strip to the control itself. Each
' handler method detaches every handler first and re-attaches only when RemoveOnly is False, so
' repeated calls leave at most one subscription per handler. AddHandler and RemoveHandler on a
' field that is still Nothing throw, so the controls must exist before either handler method runs;
' for the tool strip items, that means RenderToolStrip has to run first.
Imports System.ComponentModel

Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.WebServices.DTO.RE

Imports LuminateOnlineREPluginUI.PluginBase

Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits System.Windows.Forms.UserControl
    Implements Eltelix.PIA.RE7.BBInterfaces.IBBMoveServer
    Implements IPluginTransactionProcessor
    Implements ISupportsResolveAndContinue

    ''' <summary>
    ''' Declared WithEvents, but no Handles clause uses it here. Its SelectedIndexChanged handler is
    ''' attached and detached by hand in AddRemoveControlHandlers, so it must be assigned before
    ''' that method runs at all.
    ''' </summary>
    Private WithEvents TabControl1 As System.Windows.Forms.TabControl
    ''' <summary>
    ''' As with TabControl1, its CheckedChanged handler, Spouse_CheckedChanged, is managed by
    ''' AddRemoveControlHandlers rather than by a Handles clause.
    ''' </summary>
    Private WithEvents CheckBoxSpouseAll As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Each call creates new instances of every strip item and stores them in the control's fields.
    ''' It configures and groups them between SuspendLayout and ResumeLayout, so the panel and
    ''' strips lay out once at the end rather than after each property change. The strips are added
    ''' hidden, so other code must set Visible on the one to show; only the profile Close button's
    ''' visibility is decided here.
    ''' </summary>
    Private Sub RenderToolStrip()
        ''Profile Tool Strip Components

        Me.RemoveRelationshipToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteTransactionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem

        ''Search Tool Strip Components
        Me.ToolStrip_Search = New System.Windows.Forms.ToolStrip
        ' The link drop-down offers two choices: create a new record, or choose the selected one.
        ' ToolStripButton_LinkSelected is a plain button with the same caption and image that
        ' starts hidden. It and the Choose Selected menu item are both wired to
        ' ToolStripMenuItem_LinkSelected_Click, so either route runs the same code.
        Me.ToolStripDropDownButton_Search_LinkConstit = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripMenuItem_Search_LinkNew = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem_LinkSelected = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButton_LinkSelected = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_Search_OpenConstit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_Search_ClearCriteria = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_Search_Close = New System.Windows.Forms.ToolStripButton

        ''Update Tool Strip Components
        Me.ToolStrip_Update = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton_Update_SaveClose = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_Update_OpenConstit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_Update_Close = New System.Windows.Forms.ToolStripButton

        ''Profile Tool Strip Components
        Me.ToolStrip_Profile = New System.Windows.Forms.ToolStrip
        ' A split button rather than a plain button. Its main face raises ButtonClick and its
        ' arrow opens a drop-down holding the Apply Selected item, which is why the handler method
        ' subscribes to ButtonClick for it.
        Me.ToolStripButton_Profile_Complete = New System.Windows.Forms.ToolStripSplitButton
        Me.ToolStripButton_Profile_CompleteAndOpen = New System.Windows.Forms.ToolStripButton
        Me.ToolStripMenuItem_DoNotMarkCompleted = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButton_Profile_DeleteTran = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton_Profile_RecordLinking = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripMenuItem_Profile_Find = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem_Profile_OpenConstit = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem_Profile_Unlink = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripMenuItem_Profile_CreateNewAndProcess = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButton_Profile_Close = New System.Windows.Forms.ToolStripButton
        ' Gets the same caption and image as the Process split button. Its Click event is wired to
        ' ToolStripMenuItem_MarkCompleted_Click in AddRemoveToolStripItemHandlers.
        Me.ToolStripMenuItem_MarkCompleted = New System.Windows.Forms.ToolStripMenuItem
        ''Status Strip
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        ' The status label is the only item of StatusStrip1. Separators 5 and 4 go on the search
        ' strip, 6 on the update strip, 2 and 3 on the profile strip, and 7 inside the Record
        ' Linking drop-down. Each is sized 6 by 25 to match the 25-pixel strip height.
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator

        ' Layout is suspended on the panel and on every strip before items are added. Each call is
        ' matched by a ResumeLayout at the end of the method; one left unmatched would keep that
        ' container from laying out its children.
        Me.pnl_Top.SuspendLayout()
        Me.ToolStrip_Search.SuspendLayout()
        Me.ToolStrip_Update.SuspendLayout()
        Me.ToolStrip_Profile.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()

        ''Profile Tool Strip Component Properties
        ''pnl_Top
        Me.pnl_Top.Controls.Add(Me.ToolStrip_Search)
        Me.pnl_Top.Controls.Add(Me.ToolStrip_Update)
        Me.pnl_Top.Controls.Add(Me.ToolStrip_Profile)

        '' RemoveRelationshipToolStripMenuItem
        Me.RemoveRelationshipToolStripMenuItem.Name = "RemoveRelationshipToolStripMenuItem"
        Me.RemoveRelationshipToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.RemoveRelationshipToolStripMenuItem.Text = "Delete Relationship"
        '' DeleteTransactionToolStripMenuItem
        Me.DeleteTransactionToolStripMenuItem.Name = "DeleteTransactionToolStripMenuItem"
        Me.DeleteTransactionToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.DeleteTransactionToolStripMenuItem.Text = "Remove from Constituent"
        '' ToolStripSeparator1
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)

        ''Search Tool Strip Component Properties
        '' ToolStrip_Search
        Me.ToolStrip_Search.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButton_Search_LinkConstit, Me.ToolStripButton_LinkSelected, Me.ToolStripButton_Search_OpenConstit, Me.ToolStripSeparator5, _
                 Me.ToolStripButton_Search_ClearCriteria, Me.ToolStripSeparator4, Me.ToolStripButton_Search_Close})
        Me.ToolStrip_Search.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip_Search.Name = "ToolStrip_Search"
        Me.ToolStrip_Search.Size = New System.Drawing.Size(635, 25)
        ' Hidden at creation like the other two strips. Its TabIndex of 12 sits between the
        ' profile strip's 11 and the update strip's 13.
        Me.ToolStrip_Search.Visible = False
        Me.ToolStrip_Search.Dock = DockStyle.Top
        Me.ToolStrip_Search.TabIndex = 12
        '' ToolStripDropDownButton_Search_LinkConstit
        Me.ToolStripDropDownButton_Search_LinkConstit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Search_LinkNew, Me.ToolStripMenuItem_LinkSelected})
        ' Images come from GetImageFromResource by resource name. With ImageTransparentColor set
        ' to Magenta, every magenta pixel of the image is drawn transparent. The ampersand in a
        ' caption makes the next letter a mnemonic, so Link Constituent answers Alt+L.
        Me.ToolStripDropDownButton_Search_LinkConstit.Image = GetImageFromResource("ToolStripButton_Link.Image.png")
        Me.ToolStripDropDownButton_Search_LinkConstit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton_Search_LinkConstit.Name = "ToolStripDropDownButton_Search_LinkConstit"
        Me.ToolStripDropDownButton_Search_LinkConstit.Size = New System.Drawing.Size(113, 22)
        Me.ToolStripDropDownButton_Search_LinkConstit.Text = "&Link Constituent"
        'ToolStripMenuItem_Search_LinkNew
        Me.ToolStripMenuItem_Search_LinkNew.Image = GetImageFromResource("ToolStripButton_New.Image.gif")
        Me.ToolStripMenuItem_Search_LinkNew.Name = "ToolStripMenuItem_Search_LinkNew"
        Me.ToolStripMenuItem_Search_LinkNew.Size = New System.Drawing.Size(224, 22)
        ' Inside the open drop-down, the ampersand makes N select Create New Constituent and S
        ' select Choose Selected Constituent.
        Me.ToolStripMenuItem_Search_LinkNew.Text = "Create &New Constituent"
        'ToolStripMenuItem_LinkSelected
        Me.ToolStripMenuItem_LinkSelected.Image = GetImageFromResource("ToolStripButton_Selected.Image.gif")
        Me.ToolStripMenuItem_LinkSelected.Name = "ToolStripMenuItem_LinkSelected"
        Me.ToolStripMenuItem_LinkSelected.Size = New System.Drawing.Size(224, 22)
        Me.ToolStripMenuItem_LinkSelected.Text = "Choose &Selected Constituent"
        '' ToolStripButton_LinkSelected
        Me.ToolStripButton_LinkSelected.Image = GetImageFromResource("ToolStripButton_Link.Image.png")
        Me.ToolStripButton_LinkSelected.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_LinkSelected.Name = "ToolStripButton_LinkSelected"
        Me.ToolStripButton_LinkSelected.Size = New System.Drawing.Size(113, 22)
        Me.ToolStripButton_LinkSelected.Text = "&Link Constituent"
        ' Starts hidden, so the drop-down above is the only visible link control until other code
        ' changes this. Both carry the same Alt+L mnemonic.
        Me.ToolStripButton_LinkSelected.Visible = False
        '' ToolStripButton_Search_OpenConstit
        Me.ToolStripButton_Search_OpenConstit.Image = GetImageFromResource("ToolStripButton_OpenEdit.Image.png")
        Me.ToolStripButton_Search_OpenConstit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Search_OpenConstit.Name = "ToolStripButton_Search_OpenConstit"
        Me.ToolStripButton_Search_OpenConstit.Size = New System.Drawing.Size(112, 22)
        Me.ToolStripButton_Search_OpenConstit.Text = "&Open Constituent"
        '' ToolStripSeparator5
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '' ToolStripButton_Search_ClearCriteria
        Me.ToolStripButton_Search_ClearCriteria.Image = GetImageFromResource("ToolStripButton_ClearCriteria.Image.png")
        Me.ToolStripButton_Search_ClearCriteria.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Search_ClearCriteria.Name = "ToolStripButton_Search_ClearCriteria"
        Me.ToolStripButton_Search_ClearCriteria.Size = New System.Drawing.Size(126, 22)
        ' This caption has no ampersand, so the button has no Alt-key mnemonic, unlike the link,
        ' open and close buttons.
        Me.ToolStripButton_Search_ClearCriteria.Text = "Clear Search Criteria"
        '' ToolStripSeparator4
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '' ToolStripButton_Search_Close
        Me.ToolStripButton_Search_Close.Image = GetImageFromResource("ToolStripButton_Close.Image.png")
        Me.ToolStripButton_Search_Close.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Search_Close.Name = "ToolStripButton_Search_Close"
        Me.ToolStripButton_Search_Close.Size = New System.Drawing.Size(53, 22)
        ' Each strip has its own Close button with its own handler:
        ' ToolStripButton_Search_Close_Click here, and Update and Profile variants on the other
        ' strips.
        Me.ToolStripButton_Search_Close.Text = "&Close"

        ''Update Tool Strip Component Properties
        '' ToolStrip_Update
        Me.ToolStrip_Update.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_Update_SaveClose, Me.ToolStripButton_Update_OpenConstit, _
                 Me.ToolStripSeparator6, Me.ToolStripButton_Update_Close})
        ' The update strip holds Save and Close, Open Constituent, a separator and Close, in that
        ' order.
        Me.ToolStrip_Update.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip_Update.Name = "ToolStrip_Update"
        Me.ToolStrip_Update.Size = New System.Drawing.Size(635, 25)
        Me.ToolStrip_Update.TabIndex = 13
        Me.ToolStrip_Update.Visible = False
        Me.ToolStrip_Update.Dock = DockStyle.Top
        Me.ToolStrip_Update.Text = "ToolStrip1"
        '' ToolStripButton_Update_SaveClose
        Me.ToolStripButton_Update_SaveClose.Image = GetImageFromResource("ToolStripButton_Save.Image.png")
        Me.ToolStripButton_Update_SaveClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Update_SaveClose.Name = "ToolStripButton_Update_SaveClose"
        Me.ToolStripButton_Update_SaveClose.Size = New System.Drawing.Size(101, 22)
        Me.ToolStripButton_Update_SaveClose.Text = "&Save and Close"
        '' ToolStripButton_Update_OpenConstit
        Me.ToolStripButton_Update_OpenConstit.Image = GetImageFromResource("ToolStripButton_Open.Image.png")
        Me.ToolStripButton_Update_OpenConstit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Update_OpenConstit.Name = "ToolStripButton_Update_OpenConstit"
        Me.ToolStripButton_Update_OpenConstit.Size = New System.Drawing.Size(112, 22)
        Me.ToolStripButton_Update_OpenConstit.Text = "&Open Constituent"
        '' ToolStripSeparator6
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '' ToolStripButton_Update_Close
        Me.ToolStripButton_Update_Close.Image = GetImageFromResource("ToolStripButton_Close.Image.png")
        Me.ToolStripButton_Update_Close.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Update_Close.Name = "ToolStripButton_Update_Close"
        Me.ToolStripButton_Update_Close.Size = New System.Drawing.Size(53, 22)
        Me.ToolStripButton_Update_Close.Text = "&Close"

        ''Profile Tool Strip Component Properties
        '' ToolStrip_Profile
        Me.ToolStrip_Profile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton_Profile_Complete, Me.ToolStripButton_Profile_CompleteAndOpen, Me.ToolStripButton_Profile_DeleteTran, Me.ToolStripSeparator2, Me.ToolStripButton_Profile_RecordLinking, Me.ToolStripSeparator3, Me.ToolStripButton_Profile_Close})
        ' The profile strip holds the Process split button, Process and Open, Reject, a separator,
        ' the Record Linking drop-down, a separator and Close. The Apply Selected item lives
        ' inside the Process split button, not on the strip itself.
        Me.ToolStrip_Profile.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip_Profile.Name = "ToolStrip_Profile"
        Me.ToolStrip_Profile.Size = New System.Drawing.Size(635, 25)
        Me.ToolStrip_Profile.TabIndex = 11
        Me.ToolStrip_Profile.Text = "ToolStrip1"
        Me.ToolStrip_Profile.Visible = False
        Me.ToolStrip_Profile.Dock = DockStyle.Top
        '' ToolStripButton_Profile_Complete
        Me.ToolStripButton_Profile_Complete.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_DoNotMarkCompleted})
        Me.ToolStripButton_Profile_Complete.Image = GetImageFromResource("ToolStripButton_Complete.Image.png")
        Me.ToolStripButton_Profile_Complete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Profile_Complete.Name = "ToolStripButton_Profile_Complete"
        Me.ToolStripButton_Profile_Complete.Size = New System.Drawing.Size(135, 22)
        Me.ToolStripButton_Profile_Complete.Text = "Process"
        '' ToolStripButton_Profile_CompleteAndOpen
        Me.ToolStripButton_Profile_CompleteAndOpen.Image = GetImageFromResource("ToolStripButton_Complete.Image.png")
        Me.ToolStripButton_Profile_CompleteAndOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Profile_CompleteAndOpen.Name = "ToolStripButton_Profile_CompleteAndOpen"
        Me.ToolStripButton_Profile_CompleteAndOpen.Size = New System.Drawing.Size(135, 22)
        ' Shares the Process image. Its Click event is wired to a method named
        ' ToolStripButton_Profile_CompleteAndOpen_ButtonClick, even though it is a plain button.
        Me.ToolStripButton_Profile_CompleteAndOpen.Text = "Process and Open"
        '' ToolStripMenuItem_DoNotMarkCompleted
        Me.ToolStripMenuItem_DoNotMarkCompleted.Image = GetImageFromResource("ToolStripButton_Save.Image.png")
        Me.ToolStripMenuItem_DoNotMarkCompleted.Name = "ToolStripMenuItem_DoNotMarkCompleted"
        Me.ToolStripMenuItem_DoNotMarkCompleted.Size = New System.Drawing.Size(199, 22)
        ' The only entry in the Process split button's drop-down. It is reached through the arrow
        ' part, so choosing it does not raise the split button's ButtonClick.
        Me.ToolStripMenuItem_DoNotMarkCompleted.Text = "Apply Selected"
        '' ToolStripButton_Profile_DeleteTran
        Me.ToolStripButton_Profile_DeleteTran.Image = GetImageFromResource("ToolStripButton_Delete.Image.png")
        Me.ToolStripButton_Profile_DeleteTran.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Profile_DeleteTran.Name = "ToolStripButton_Profile_DeleteTran"
        Me.ToolStripButton_Profile_DeleteTran.Size = New System.Drawing.Size(117, 22)
        ' The button named DeleteTran is captioned Reject, answers Alt+R, and runs
        ' ToolStripButton_Profile_DeleteTran_Click.
        Me.ToolStripButton_Profile_DeleteTran.Text = "&Reject"
        '' ToolStripSeparator2
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '' ToolStripButton_Profile_RecordLinking
        Me.ToolStripButton_Profile_RecordLinking.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Profile_Find, Me.ToolStripMenuItem_Profile_OpenConstit, Me.ToolStripMenuItem_Profile_Unlink, Me.ToolStripSeparator7, Me.ToolStripMenuItem_Profile_CreateNewAndProcess})
        ' The drop-down entries appear as Find, Open, Unlink, a separator, then Create New and
        ' Process. Each has its own Click handler in AddRemoveToolStripItemHandlers.
        Me.ToolStripButton_Profile_RecordLinking.Image = GetImageFromResource("ToolStripButton_RecordLinking.gif")
        Me.ToolStripButton_Profile_RecordLinking.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Profile_RecordLinking.Name = "ToolStripButton_Profile_RecordLinking"
        Me.ToolStripButton_Profile_RecordLinking.Size = New System.Drawing.Size(112, 22)
        Me.ToolStripButton_Profile_RecordLinking.Text = "Record &Linking"
        'ToolStripMenuItem_Profile_Find
        Me.ToolStripMenuItem_Profile_Find.Image = GetImageFromResource("ToolStripMenuItem_Profile_Find.png")
        Me.ToolStripMenuItem_Profile_Find.Name = "ToolStripMenuItem_Profile_Find"
        Me.ToolStripMenuItem_Profile_Find.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem_Profile_Find.Text = "&Find Constituent"
        'ToolStripMenuItem_Profile_OpenConstit
        Me.ToolStripMenuItem_Profile_OpenConstit.Image = GetImageFromResource("ToolStripButton_OpenEdit.Image.png")
        Me.ToolStripMenuItem_Profile_OpenConstit.Name = "ToolStripMenuItem_Profile_OpenConstit"
        Me.ToolStripMenuItem_Profile_OpenConstit.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem_Profile_OpenConstit.Text = "&Open Constituent"
        'ToolStripMenuItem_Profile_Unlink
        Me.ToolStripMenuItem_Profile_Unlink.Image = GetImageFromResource("ToolStripMenuItem_Profile_Unlink.png")
        Me.ToolStripMenuItem_Profile_Unlink.Name = "ToolStripMenuItem_Profile_Unlink"
        Me.ToolStripMenuItem_Profile_Unlink.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem_Profile_Unlink.Text = "&Unlink"
        'ToolStripSeparator7
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        'ToolStripMenuItem_Profile_CreateNewAndProcess
        Me.ToolStripMenuItem_Profile_CreateNewAndProcess.Image = GetImageFromResource("ToolStripButton_New.Image.gif")
        Me.ToolStripMenuItem_Profile_CreateNewAndProcess.Name = "ToolStripMenuItem_Profile_CreateNewAndProcess"
        Me.ToolStripMenuItem_Profile_CreateNewAndProcess.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem_Profile_CreateNewAndProcess.Text = "&Create New and Process"
        'ToolStripSeparator3
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '' ToolStripButton_Profile_Close
        Me.ToolStripButton_Profile_Close.Image = GetImageFromResource("ToolStripButton_Close.Image.png")
        Me.ToolStripButton_Profile_Close.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton_Profile_Close.Name = "ToolStripButton_Profile_Close"
        Me.ToolStripButton_Profile_Close.Size = New System.Drawing.Size(53, 22)
        Me.ToolStripButton_Profile_Close.Text = "&Close"
        ' Visibility is read from IsAutomationEnvironment once, at render time. If that value
        ' changes later, the button does not follow it unless Visible is set again; a render while
        ' the flag is False leaves the profile strip with no Close button.
        Me.ToolStripButton_Profile_Close.Visible = Me.IsAutomationEnvironment
        'ToolStripMenuItem_MarkCompleted
        Me.ToolStripMenuItem_MarkCompleted.Image = GetImageFromResource("ToolStripButton_Complete.Image.png")
        Me.ToolStripMenuItem_MarkCompleted.Name = "ToolStripMenuItem_MarkCompleted"
        Me.ToolStripMenuItem_MarkCompleted.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem_MarkCompleted.Text = "Process"
        '' StatusStrip1
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        ' StatusStrip1 goes straight onto the control, not onto pnl_Top, and a StatusStrip docks
        ' to the bottom by default. The location 0,618 plus the height 22 puts its lower edge at
        ' 640 before docking adjusts it.
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 618)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(635, 22)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '' ToolStripStatusLabel1
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(136, 17)
        ' The initial status text is DEFAULT_STATUS_BAR_TEXT. The label's 136 by 17 size fits
        ' inside the 22-pixel strip.
        Me.ToolStripStatusLabel1.Text = DEFAULT_STATUS_BAR_TEXT
        Me.Controls.Add(Me.StatusStrip1)

        ' ResumeLayout with no argument applies pending layout immediately. The strips instead use
        ' ResumeLayout(False) followed by an explicit PerformLayout, which likewise gives one
        ' layout pass per container.
        Me.pnl_Top.ResumeLayout()
        Me.pnl_Top.PerformLayout()


        Me.ToolStrip_Search.ResumeLayout(False)
        Me.ToolStrip_Search.PerformLayout()
        Me.ToolStrip_Update.ResumeLayout(False)
        Me.ToolStrip_Update.PerformLayout()
        Me.ToolStrip_Profile.ResumeLayout(False)
        Me.ToolStrip_Profile.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()

    End Sub
    ''' <summary>
    ''' Detaches twelve CheckedChanged, SelectedIndexChanged and Click handlers and, unless
    ''' RemoveOnly is True, attaches the same twelve again. Removing a delegate that is not attached
    ''' does nothing, so removing first leaves at most one subscription per handler however often
    ''' this runs. Without that step, each extra call would make a handler fire once more per event.
    ''' Code that changes these controls between a RemoveOnly call and a later plain call does so
    ''' without running the handlers.
    ''' </summary>
    Private Sub AddRemoveControlHandlers(Optional ByVal RemoveOnly As Boolean = False)

        RemoveHandler opt_AddNewAddress.CheckedChanged, AddressOf opt_AddNewAddress_CheckedChanged
        RemoveHandler opt_MakePrefAddr.CheckedChanged, AddressOf opt_MakePrefAddr_CheckedChanged
        RemoveHandler chk_MakeNewPrimAddr.CheckedChanged, AddressOf chk_MakeNewPrimAddr_CheckedChanged
        RemoveHandler opt_AddNewPrimBus.CheckedChanged, AddressOf opt_AddNewPrimBus_CheckedChanged
        RemoveHandler chk_MakeNewPrimBus.CheckedChanged, AddressOf chk_MakeNewPrimBus_CheckedChanged
        ' TabControl1 and CheckBoxSpouseAll are the WithEvents fields declared at the top of this
        ' file. Like the other controls here, they must already be assigned, because RemoveHandler
        ' on a Nothing field throws.
        RemoveHandler TabControl1.SelectedIndexChanged, AddressOf TabControl1_SelectedIndexChanged
        RemoveHandler ButtonSearch.Click, AddressOf ButtonSearch_Click
        ' The primary business, address, bio and spouse "All" check boxes use handlers whose names
        ' drop the CheckBox prefix, while the attributes box keeps it. This pairing is the only
        ' thing connecting each box to its handler.
        RemoveHandler CheckBoxPriBusAll.CheckedChanged, AddressOf PriBus_CheckedChanged
        RemoveHandler CheckBoxAddressAll.CheckedChanged, AddressOf Address_CheckedChanged
        RemoveHandler CheckBoxBioAll.CheckedChanged, AddressOf Bio_CheckedChanged
        RemoveHandler CheckBoxSpouseAll.CheckedChanged, AddressOf Spouse_CheckedChanged
        RemoveHandler CheckBoxAttributesAll.CheckedChanged, AddressOf CheckBoxAttributesAll_CheckedChanged

        ' The add block mirrors the remove block line for line. A handler added here without a
        ' matching remove above would pile up an extra subscription on each call.
        If Not RemoveOnly Then
            AddHandler opt_AddNewAddress.CheckedChanged, AddressOf opt_AddNewAddress_CheckedChanged
            AddHandler opt_MakePrefAddr.CheckedChanged, AddressOf opt_MakePrefAddr_CheckedChanged
            AddHandler chk_MakeNewPrimAddr.CheckedChanged, AddressOf chk_MakeNewPrimAddr_CheckedChanged
            AddHandler opt_AddNewPrimBus.CheckedChanged, AddressOf opt_AddNewPrimBus_CheckedChanged
            AddHandler chk_MakeNewPrimBus.CheckedChanged, AddressOf chk_MakeNewPrimBus_CheckedChanged
            AddHandler TabControl1.SelectedIndexChanged, AddressOf TabControl1_SelectedIndexChanged
            AddHandler ButtonSearch.Click, AddressOf ButtonSearch_Click
            AddHandler CheckBoxPriBusAll.CheckedChanged, AddressOf PriBus_CheckedChanged
            AddHandler CheckBoxAddressAll.CheckedChanged, AddressOf Address_CheckedChanged
            AddHandler CheckBoxBioAll.CheckedChanged, AddressOf Bio_CheckedChanged
            AddHandler CheckBoxSpouseAll.CheckedChanged, AddressOf Spouse_CheckedChanged
            AddHandler CheckBoxAttributesAll.CheckedChanged, AddressOf CheckBoxAttributesAll_CheckedChanged
        End If

    End Sub

    ''' <summary>
    ''' Uses the same remove-then-add pattern for the nineteen tool strip item handlers. The whole
    ''' body is skipped when ToolStripActive is False, so in that state nothing is detached either
    ''' and any handlers attached earlier stay attached.
    ''' </summary>
    Private Sub AddRemoveToolStripItemHandlers(Optional ByVal RemoveOnly As Boolean = False)

        ' When ToolStripActive is True, every item referenced below must already exist, which
        ' RenderToolStrip provides. Calling this with the flag True before RenderToolStrip has run
        ' would hit Nothing fields and throw.
        If Me.ToolStripActive Then
            RemoveHandler ToolStripMenuItem_DoNotMarkCompleted.Click, AddressOf ToolStripMenuItem_DoNotMarkCompleted_Click
            RemoveHandler ToolStripMenuItem_MarkCompleted.Click, AddressOf ToolStripMenuItem_MarkCompleted_Click
            ' Subscribes to ButtonClick rather than Click, so opening the split button's arrow
            ' does not run the process handler.
            RemoveHandler ToolStripButton_Profile_Complete.ButtonClick, AddressOf ToolStripButton_Profile_Complete_ButtonClick
            RemoveHandler ToolStripButton_Profile_CompleteAndOpen.Click, AddressOf ToolStripButton_Profile_CompleteAndOpen_ButtonClick
            RemoveHandler ToolStripMenuItem_Profile_OpenConstit.Click, AddressOf ToolStripMenuItem_Profile_OpenConstit_Click
            RemoveHandler ToolStripMenuItem_Profile_Find.Click, AddressOf ToolStripMenuItem_Profile_Find_Click
            RemoveHandler ToolStripMenuItem_Profile_Unlink.Click, AddressOf ToolStripMenuItem_Profile_Unlink_Click
            RemoveHandler ToolStripMenuItem_Profile_CreateNewAndProcess.Click, AddressOf ToolStripMenuItem_Profile_CreateNewAndProcess_Click
            RemoveHandler ToolStripButton_Profile_DeleteTran.Click, AddressOf ToolStripButton_Profile_DeleteTran_Click
            RemoveHandler ToolStripMenuItem_Search_LinkNew.Click, AddressOf ToolStripMenuItem_Search_LinkNew_Click
            RemoveHandler ToolStripMenuItem_LinkSelected.Click, AddressOf ToolStripMenuItem_LinkSelected_Click
            ' The menu item and the initially hidden button share
            ' ToolStripMenuItem_LinkSelected_Click, so both registrations must be removed and
            ' added together.
            RemoveHandler ToolStripButton_LinkSelected.Click, AddressOf ToolStripMenuItem_LinkSelected_Click
            RemoveHandler ToolStripButton_Search_OpenConstit.Click, AddressOf ToolStripButton_Search_OpenConstit_Click
            RemoveHandler ToolStripButton_Search_ClearCriteria.Click, AddressOf ToolStripButton_Search_ClearCriteria_Click

            ' The save and open buttons of the update strip and the close buttons of all three
            ' strips are grouped here, each with a handler of its own.
            RemoveHandler ToolStripButton_Update_SaveClose.Click, AddressOf ToolStripButton_Update_SaveClose_Click
            RemoveHandler ToolStripButton_Update_OpenConstit.Click, AddressOf ToolStripButton_Update_OpenConstit_Click
            RemoveHandler ToolStripButton_Update_Close.Click, AddressOf ToolStripButton_Update_Close_Click
            RemoveHandler ToolStripButton_Search_Close.Click, AddressOf ToolStripButton_Search_Close_Click
            RemoveHandler ToolStripButton_Profile_Close.Click, AddressOf ToolStripButton_Profile_Close_Click

            ' Mirrors the remove list item for item, so after a plain call each item has exactly
            ' one subscription to its handler.
            If Not RemoveOnly Then
                AddHandler ToolStripMenuItem_DoNotMarkCompleted.Click, AddressOf ToolStripMenuItem_DoNotMarkCompleted_Click
                AddHandler ToolStripMenuItem_MarkCompleted.Click, AddressOf ToolStripMenuItem_MarkCompleted_Click
                AddHandler ToolStripButton_Profile_Complete.ButtonClick, AddressOf ToolStripButton_Profile_Complete_ButtonClick
                AddHandler ToolStripButton_Profile_CompleteAndOpen.Click, AddressOf ToolStripButton_Profile_CompleteAndOpen_ButtonClick
                AddHandler ToolStripMenuItem_Profile_OpenConstit.Click, AddressOf ToolStripMenuItem_Profile_OpenConstit_Click
                AddHandler ToolStripMenuItem_Profile_Find.Click, AddressOf ToolStripMenuItem_Profile_Find_Click
                AddHandler ToolStripMenuItem_Profile_Unlink.Click, AddressOf ToolStripMenuItem_Profile_Unlink_Click
                AddHandler ToolStripMenuItem_Profile_CreateNewAndProcess.Click, AddressOf ToolStripMenuItem_Profile_CreateNewAndProcess_Click
                AddHandler ToolStripButton_Profile_DeleteTran.Click, AddressOf ToolStripButton_Profile_DeleteTran_Click
                AddHandler ToolStripMenuItem_Search_LinkNew.Click, AddressOf ToolStripMenuItem_Search_LinkNew_Click
                AddHandler ToolStripMenuItem_LinkSelected.Click, AddressOf ToolStripMenuItem_LinkSelected_Click
                AddHandler ToolStripButton_LinkSelected.Click, AddressOf ToolStripMenuItem_LinkSelected_Click
                AddHandler ToolStripButton_Search_OpenConstit.Click, AddressOf ToolStripButton_Search_OpenConstit_Click
                AddHandler ToolStripButton_Search_ClearCriteria.Click, AddressOf ToolStripButton_Search_ClearCriteria_Click

                AddHandler ToolStripButton_Update_SaveClose.Click, AddressOf ToolStripButton_Update_SaveClose_Click
                AddHandler ToolStripButton_Update_OpenConstit.Click, AddressOf ToolStripButton_Update_OpenConstit_Click
                AddHandler ToolStripButton_Update_Close.Click, AddressOf ToolStripButton_Update_Close_Click
                AddHandler ToolStripButton_Search_Close.Click, AddressOf ToolStripButton_Search_Close_Click
                AddHandler ToolStripButton_Profile_Close.Click, AddressOf ToolStripButton_Profile_Close_Click

            End If
        End If

    End Sub

End Class
