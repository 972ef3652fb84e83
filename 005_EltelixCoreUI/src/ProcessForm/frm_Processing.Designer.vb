Namespace ProcessForm

Partial Class frm_Processing
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblLegend As System.Windows.Forms.Label
    Private WithEvents aniPicture As AxMicrosoft.PIA.MSComCtl2.AxAnimation

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frm_Processing))
        Me.lblLegend = New System.Windows.Forms.Label
        Me.aniPicture = New AxMicrosoft.PIA.MSComCtl2.AxAnimation
        CType(Me.aniPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLegend
        '
        Me.lblLegend.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLegend.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblLegend.Location = New System.Drawing.Point(16, 16)
        Me.lblLegend.Name = "lblLegend"
        Me.lblLegend.Size = New System.Drawing.Size(208, 60)
        Me.lblLegend.TabIndex = 1
        '
        'aniPicture
        '
        Me.aniPicture.Location = New System.Drawing.Point(232, 16)
        Me.aniPicture.Name = "aniPicture"
        Me.aniPicture.OcxState = CType(resources.GetObject("aniPicture.OcxState"), System.Windows.Forms.AxHost.State)
        Me.aniPicture.Size = New System.Drawing.Size(48, 52)
        Me.aniPicture.TabIndex = 2
        '
        'frm_Processing2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(290, 77)
        Me.Controls.Add(Me.aniPicture)
        Me.Controls.Add(Me.lblLegend)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frm_Processing2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Processing"
        CType(Me.aniPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
