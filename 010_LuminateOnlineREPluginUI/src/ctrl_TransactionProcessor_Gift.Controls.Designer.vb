Imports Eltelix.PIA.RE7.RELibUI

Partial Class ctrl_TransactionProcessor_Gift
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents ToolStrip_Main As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton_Complete As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolStripMenuItem_DoNotMarkCompleted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButtonDeleteTransaction As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PanelConstit As System.Windows.Forms.Panel
    Friend WithEvents TextBoxMatch_Constit As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Constit As System.Windows.Forms.TextBox
    Friend WithEvents ToolStrip_Constit As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton_FindConstit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_OpenConstit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_ResetConstit As System.Windows.Forms.ToolStripButton
    Friend WithEvents LabelConstitHeader As System.Windows.Forms.Label
    Friend WithEvents LabelLinkConstitMatch As System.Windows.Forms.Label
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents LabelAutoMatch_Constit As System.Windows.Forms.Label
    Friend WithEvents PanelTribute As System.Windows.Forms.Panel
    Friend WithEvents TextBox_Tribute As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMatch_Tribute As System.Windows.Forms.TextBox
    Friend WithEvents ToolStrip_Tribute As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton_FindTribute As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_CreateNewTribute As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_ResetTribute As System.Windows.Forms.ToolStripButton
    Friend WithEvents LabelTributeHeader As System.Windows.Forms.Label
    Friend WithEvents LabelLinkedTribute As System.Windows.Forms.Label
    Friend WithEvents LabelTributeOnlineData As System.Windows.Forms.Label
    Friend WithEvents LabelAutoMatch_Tribute As System.Windows.Forms.Label
    Friend WithEvents PanelBank As System.Windows.Forms.Panel
    Friend WithEvents TextBox_Bank As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMatch_Bank As System.Windows.Forms.TextBox
    Friend WithEvents ToolStrip_Bank As System.Windows.Forms.ToolStrip
    Friend WithEvents LabelBankHeader As System.Windows.Forms.Label
    Friend WithEvents LabelLinkedBank As System.Windows.Forms.Label
    Friend WithEvents LabelBankOnlineData As System.Windows.Forms.Label
    Friend WithEvents LabelAutoMatch_Bank As System.Windows.Forms.Label
    Friend WithEvents PanelDesignation As System.Windows.Forms.Panel
    Friend WithEvents TextBoxMatch_Designation As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Designation As System.Windows.Forms.TextBox
    Friend WithEvents ToolStrip_Fund As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton_FindFunds As System.Windows.Forms.ToolStripButton
    Friend WithEvents LabelFundHeader As System.Windows.Forms.Label
    Friend WithEvents LabelLinkedFunds As System.Windows.Forms.Label
    Friend WithEvents LabelFundsOnlineData As System.Windows.Forms.Label
    Friend WithEvents LabelAutoMatch_Designation As System.Windows.Forms.Label
    Friend WithEvents PanelMatchingGift As System.Windows.Forms.Panel
    Friend WithEvents TextBox_MatchingGift As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMatch_MatchingGift As System.Windows.Forms.TextBox
    Friend WithEvents ToolStrip_MatchingGift As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton_FindGift As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton_ResetGift As System.Windows.Forms.ToolStripButton
    Friend WithEvents LabelMatchGiftHeader As System.Windows.Forms.Label
    Friend WithEvents LabelMatchedGiftLinking As System.Windows.Forms.Label
End Class
