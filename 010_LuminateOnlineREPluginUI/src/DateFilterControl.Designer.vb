<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateFilterControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.RadioButtonAllDates = New System.Windows.Forms.RadioButton()
        Me.RadioButtonSpecificPeriod = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.EndDateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.StartDateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.LabelStart = New System.Windows.Forms.Label()
        Me.LabelEnd = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'RadioButtonAllDates
        '
        Me.RadioButtonAllDates.AutoSize = True
        Me.RadioButtonAllDates.Checked = True
        Me.RadioButtonAllDates.Location = New System.Drawing.Point(3, 15)
        Me.RadioButtonAllDates.Name = "RadioButtonAllDates"
        Me.RadioButtonAllDates.Size = New System.Drawing.Size(101, 17)
        Me.RadioButtonAllDates.TabIndex = 35
        Me.RadioButtonAllDates.TabStop = True
        Me.RadioButtonAllDates.Text = "Display all dates"
        Me.RadioButtonAllDates.UseVisualStyleBackColor = True
        '
        'RadioButtonSpecificPeriod
        '
        Me.RadioButtonSpecificPeriod.AutoSize = True
        Me.RadioButtonSpecificPeriod.Location = New System.Drawing.Point(3, 34)
        Me.RadioButtonSpecificPeriod.Name = "RadioButtonSpecificPeriod"
        Me.RadioButtonSpecificPeriod.Size = New System.Drawing.Size(171, 17)
        Me.RadioButtonSpecificPeriod.TabIndex = 36
        Me.RadioButtonSpecificPeriod.Text = "Only display this specific period"
        Me.RadioButtonSpecificPeriod.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label4.Location = New System.Drawing.Point(86, 67)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(16, 13)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "to"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Date Range"
        '
        'EndDateTimePicker
        '
        Me.EndDateTimePicker.CustomFormat = "mm/dd/yyyy"
        Me.EndDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.EndDateTimePicker.Location = New System.Drawing.Point(102, 67)
        Me.EndDateTimePicker.Margin = New System.Windows.Forms.Padding(0)
        Me.EndDateTimePicker.Name = "EndDateTimePicker"
        Me.EndDateTimePicker.Size = New System.Drawing.Size(83, 20)
        Me.EndDateTimePicker.TabIndex = 39
        Me.EndDateTimePicker.Value = New Date(2014, 8, 19, 0, 0, 0, 0)
        '
        'StartDateTimePicker
        '
        Me.StartDateTimePicker.CustomFormat = "mm/dd/yyyy"
        Me.StartDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.StartDateTimePicker.Location = New System.Drawing.Point(3, 67)
        Me.StartDateTimePicker.Margin = New System.Windows.Forms.Padding(0)
        Me.StartDateTimePicker.Name = "StartDateTimePicker"
        Me.StartDateTimePicker.Size = New System.Drawing.Size(83, 20)
        Me.StartDateTimePicker.TabIndex = 37
        Me.StartDateTimePicker.Value = New Date(2014, 8, 19, 0, 0, 0, 0)
        '
        'LabelStart
        '
        Me.LabelStart.AutoSize = True
        Me.LabelStart.Location = New System.Drawing.Point(3, 52)
        Me.LabelStart.Name = "LabelStart"
        Me.LabelStart.Size = New System.Drawing.Size(29, 13)
        Me.LabelStart.TabIndex = 41
        Me.LabelStart.Text = "Start"
        '
        'LabelEnd
        '
        Me.LabelEnd.AutoSize = True
        Me.LabelEnd.Location = New System.Drawing.Point(99, 52)
        Me.LabelEnd.Name = "LabelEnd"
        Me.LabelEnd.Size = New System.Drawing.Size(26, 13)
        Me.LabelEnd.TabIndex = 42
        Me.LabelEnd.Text = "End"
        '
        'DateFilterControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.EndDateTimePicker)
        Me.Controls.Add(Me.StartDateTimePicker)
        Me.Controls.Add(Me.LabelEnd)
        Me.Controls.Add(Me.LabelStart)
        Me.Controls.Add(Me.RadioButtonAllDates)
        Me.Controls.Add(Me.RadioButtonSpecificPeriod)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Name = "DateFilterControl"
        Me.Size = New System.Drawing.Size(190, 94)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RadioButtonAllDates As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSpecificPeriod As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents EndDateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents StartDateTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents LabelStart As System.Windows.Forms.Label
    Friend WithEvents LabelEnd As System.Windows.Forms.Label
End Class
