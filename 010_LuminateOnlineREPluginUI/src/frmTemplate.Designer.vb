<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTemplate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTemplate))
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.tpTemplate = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtExportName = New System.Windows.Forms.TextBox()
        Me.tpGrid = New System.Windows.Forms.TabPage()
        Me.AxSuperGrid70Ex1 = New AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper()
        Me.tpResults = New System.Windows.Forms.TabPage()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TabControl2.SuspendLayout()
        Me.tpTemplate.SuspendLayout()
        Me.tpGrid.SuspendLayout()
        CType(Me.AxSuperGrid70Ex1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.tpTemplate)
        Me.TabControl2.Controls.Add(Me.tpGrid)
        Me.TabControl2.Controls.Add(Me.tpResults)
        Me.TabControl2.Location = New System.Drawing.Point(13, 13)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(511, 224)
        Me.TabControl2.TabIndex = 0
        '
        'tpTemplate
        '
        Me.tpTemplate.Controls.Add(Me.Label3)
        Me.tpTemplate.Controls.Add(Me.txtExportName)
        Me.tpTemplate.Location = New System.Drawing.Point(4, 22)
        Me.tpTemplate.Name = "tpTemplate"
        Me.tpTemplate.Padding = New System.Windows.Forms.Padding(3)
        Me.tpTemplate.Size = New System.Drawing.Size(503, 198)
        Me.tpTemplate.TabIndex = 0
        Me.tpTemplate.Text = "Export Template"
        Me.tpTemplate.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Name:"
        '
        'txtExportName
        '
        Me.txtExportName.Location = New System.Drawing.Point(6, 32)
        Me.txtExportName.Name = "txtExportName"
        Me.txtExportName.Size = New System.Drawing.Size(338, 20)
        Me.txtExportName.TabIndex = 0
        Me.txtExportName.Text = "Luminate Online - RELO Export"
        '
        'tpGrid
        '
        Me.tpGrid.Controls.Add(Me.AxSuperGrid70Ex1)
        Me.tpGrid.Location = New System.Drawing.Point(4, 22)
        Me.tpGrid.Name = "tpGrid"
        Me.tpGrid.Padding = New System.Windows.Forms.Padding(3)
        Me.tpGrid.Size = New System.Drawing.Size(503, 198)
        Me.tpGrid.TabIndex = 1
        Me.tpGrid.Text = "Export Options"
        Me.tpGrid.UseVisualStyleBackColor = True
        '
        'AxSuperGrid70Ex1
        '
        Me.AxSuperGrid70Ex1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.AxSuperGrid70Ex1.Enabled = True
        Me.AxSuperGrid70Ex1.Location = New System.Drawing.Point(6, 6)
        Me.AxSuperGrid70Ex1.Name = "AxSuperGrid70Ex1"
        Me.AxSuperGrid70Ex1.OcxState = CType(resources.GetObject("AxSuperGrid70Ex1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxSuperGrid70Ex1.Size = New System.Drawing.Size(491, 172)
        Me.AxSuperGrid70Ex1.TabIndex = 8
        '
        'tpResults
        '
        Me.tpResults.Controls.Add(Me.lblResult)
        Me.tpResults.Location = New System.Drawing.Point(4, 22)
        Me.tpResults.Name = "tpResults"
        Me.tpResults.Padding = New System.Windows.Forms.Padding(3)
        Me.tpResults.Size = New System.Drawing.Size(503, 198)
        Me.tpResults.TabIndex = 3
        Me.tpResults.Text = "Result"
        Me.tpResults.UseVisualStyleBackColor = True
        '
        'lblResult
        '
        Me.lblResult.AutoSize = True
        Me.lblResult.BackColor = System.Drawing.SystemColors.Control
        Me.lblResult.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResult.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblResult.Location = New System.Drawing.Point(3, 15)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(21, 20)
        Me.lblResult.TabIndex = 3
        Me.lblResult.Text = "..."
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(449, 243)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(75, 23)
        Me.btnNext.TabIndex = 9
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Enabled = False
        Me.btnBack.Location = New System.Drawing.Point(364, 243)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(75, 23)
        Me.btnBack.TabIndex = 10
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(13, 243)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmTemplate
        '
        Me.ClientSize = New System.Drawing.Size(545, 284)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.TabControl2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTemplate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "RELO Export Template"
        Me.TabControl2.ResumeLayout(False)
        Me.tpTemplate.ResumeLayout(False)
        Me.tpTemplate.PerformLayout()
        Me.tpGrid.ResumeLayout(False)
        CType(Me.AxSuperGrid70Ex1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpResults.ResumeLayout(False)
        Me.tpResults.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents tpTemplate As System.Windows.Forms.TabPage
    Friend WithEvents tpGrid As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtExportName As System.Windows.Forms.TextBox
    Friend WithEvents AxSuperGrid70Ex1 As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents tpResults As System.Windows.Forms.TabPage
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
