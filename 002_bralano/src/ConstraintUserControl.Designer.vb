<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ConstraintUserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ValuesLabel = New System.Windows.Forms.Label()
        Me.ExpectedLabel = New System.Windows.Forms.Label()
        Me.ConstraintLabel = New System.Windows.Forms.Label()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.Selection1Label = New System.Windows.Forms.Label()
        Me.Selection2Label = New System.Windows.Forms.Label()
        Me.Selection3Label = New System.Windows.Forms.Label()
        Me.TypeLabel = New System.Windows.Forms.Label()
        Me.ModusLabel = New System.Windows.Forms.Label()
        Me.OffsetLabel = New System.Windows.Forms.Label()
        Me.ValueInventorNameLabel = New System.Windows.Forms.Label()
        Me.ValueNameLabel = New System.Windows.Forms.Label()
        Me.ExpectedNameLabel = New System.Windows.Forms.Label()
        Me.ValueSelection1Label = New System.Windows.Forms.Label()
        Me.ExpectedSelection1Label = New System.Windows.Forms.Label()
        Me.ValueSelection2Label = New System.Windows.Forms.Label()
        Me.ExpectedSelection2Label = New System.Windows.Forms.Label()
        Me.ValueSelection3Label = New System.Windows.Forms.Label()
        Me.ExpectedSelection3Label = New System.Windows.Forms.Label()
        Me.ValueTypeLabel = New System.Windows.Forms.Label()
        Me.ExpectedTypeLabel = New System.Windows.Forms.Label()
        Me.ValueModusLabel = New System.Windows.Forms.Label()
        Me.ExpectedModusLabel = New System.Windows.Forms.Label()
        Me.ValueOffsetLabel = New System.Windows.Forms.Label()
        Me.ExpectedOffsetLabel = New System.Windows.Forms.Label()
        Me.UseOffsetLabel = New System.Windows.Forms.Label()
        Me.ValueOffsetCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExpectedOffsetCheckBox = New System.Windows.Forms.CheckBox()
        Me.LimitsLabel = New System.Windows.Forms.Label()
        Me.MaxLabel = New System.Windows.Forms.Label()
        Me.ValueMaxCheckBox = New System.Windows.Forms.CheckBox()
        Me.ValueMaxValueLabel = New System.Windows.Forms.Label()
        Me.ExpectedMaxCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExpectedMaxValueLabel = New System.Windows.Forms.Label()
        Me.MinLabel = New System.Windows.Forms.Label()
        Me.ValueMinCheckBox = New System.Windows.Forms.CheckBox()
        Me.ValueMinValueLabel = New System.Windows.Forms.Label()
        Me.ExpectedMinCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExpectedMinValueLabel = New System.Windows.Forms.Label()
        Me.ConstraintErrorLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ValuesLabel
        '
        Me.ValuesLabel.AutoSize = True
        Me.ValuesLabel.Location = New System.Drawing.Point(115, 11)
        Me.ValuesLabel.Name = "ValuesLabel"
        Me.ValuesLabel.Size = New System.Drawing.Size(34, 13)
        Me.ValuesLabel.TabIndex = 0
        Me.ValuesLabel.Text = "Werte"
        '
        'ExpectedLabel
        '
        Me.ExpectedLabel.AutoSize = True
        Me.ExpectedLabel.Location = New System.Drawing.Point(369, 11)
        Me.ExpectedLabel.Name = "ExpectedLabel"
        Me.ExpectedLabel.Size = New System.Drawing.Size(52, 13)
        Me.ExpectedLabel.TabIndex = 1
        Me.ExpectedLabel.Text = "Erwartet"
        '
        'ConstraintLabel
        '
        Me.ConstraintLabel.AutoSize = True
        Me.ConstraintLabel.Location = New System.Drawing.Point(16, 42)
        Me.ConstraintLabel.Name = "ConstraintLabel"
        Me.ConstraintLabel.Size = New System.Drawing.Size(58, 13)
        Me.ConstraintLabel.TabIndex = 2
        Me.ConstraintLabel.Text = "Beziehung"
        '
        'NameLabel
        '
        Me.NameLabel.AutoSize = True
        Me.NameLabel.Location = New System.Drawing.Point(16, 72)
        Me.NameLabel.Name = "NameLabel"
        Me.NameLabel.Size = New System.Drawing.Size(28, 13)
        Me.NameLabel.TabIndex = 3
        Me.NameLabel.Text = "Name"
        '
        'Selection1Label
        '
        Me.Selection1Label.AutoSize = True
        Me.Selection1Label.Location = New System.Drawing.Point(16, 102)
        Me.Selection1Label.Name = "Selection1Label"
        Me.Selection1Label.Size = New System.Drawing.Size(58, 13)
        Me.Selection1Label.TabIndex = 4
        Me.Selection1Label.Text = "Auswahl 1"
        '
        'Selection2Label
        '
        Me.Selection2Label.AutoSize = True
        Me.Selection2Label.Location = New System.Drawing.Point(16, 132)
        Me.Selection2Label.Name = "Selection2Label"
        Me.Selection2Label.Size = New System.Drawing.Size(58, 13)
        Me.Selection2Label.TabIndex = 5
        Me.Selection2Label.Text = "Auswahl 2"
        '
        'Selection3Label
        '
        Me.Selection3Label.AutoSize = True
        Me.Selection3Label.Location = New System.Drawing.Point(16, 162)
        Me.Selection3Label.Name = "Selection3Label"
        Me.Selection3Label.Size = New System.Drawing.Size(58, 13)
        Me.Selection3Label.TabIndex = 6
        Me.Selection3Label.Text = "Auswahl 3"
        Me.Selection3Label.Visible = False
        '
        'TypeLabel
        '
        Me.TypeLabel.AutoSize = True
        Me.TypeLabel.Location = New System.Drawing.Point(16, 192)
        Me.TypeLabel.Name = "TypeLabel"
        Me.TypeLabel.Size = New System.Drawing.Size(25, 13)
        Me.TypeLabel.TabIndex = 7
        Me.TypeLabel.Text = "Typ"
        '
        'ModusLabel
        '
        Me.ModusLabel.AutoSize = True
        Me.ModusLabel.Location = New System.Drawing.Point(16, 222)
        Me.ModusLabel.Name = "ModusLabel"
        Me.ModusLabel.Size = New System.Drawing.Size(34, 13)
        Me.ModusLabel.TabIndex = 8
        Me.ModusLabel.Text = "Modus"
        '
        'OffsetLabel
        '
        Me.OffsetLabel.AutoSize = True
        Me.OffsetLabel.Location = New System.Drawing.Point(16, 252)
        Me.OffsetLabel.Name = "OffsetLabel"
        Me.OffsetLabel.Size = New System.Drawing.Size(40, 13)
        Me.OffsetLabel.TabIndex = 9
        Me.OffsetLabel.Text = "Offset"
        '
        'ValueInventorNameLabel
        '
        Me.ValueInventorNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueInventorNameLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueInventorNameLabel.Location = New System.Drawing.Point(115, 40)
        Me.ValueInventorNameLabel.Name = "ValueInventorNameLabel"
        Me.ValueInventorNameLabel.Size = New System.Drawing.Size(230, 18)
        Me.ValueInventorNameLabel.TabIndex = 10
        '
        'ValueNameLabel
        '
        Me.ValueNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueNameLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueNameLabel.Location = New System.Drawing.Point(115, 70)
        Me.ValueNameLabel.Name = "ValueNameLabel"
        Me.ValueNameLabel.Size = New System.Drawing.Size(230, 18)
        Me.ValueNameLabel.TabIndex = 11
        '
        'ExpectedNameLabel
        '
        Me.ExpectedNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedNameLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedNameLabel.Location = New System.Drawing.Point(369, 70)
        Me.ExpectedNameLabel.Name = "ExpectedNameLabel"
        Me.ExpectedNameLabel.Size = New System.Drawing.Size(200, 18)
        Me.ExpectedNameLabel.TabIndex = 12
        Me.ExpectedNameLabel.Visible = False
        '
        'ValueSelection1Label
        '
        Me.ValueSelection1Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueSelection1Label.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueSelection1Label.Location = New System.Drawing.Point(115, 100)
        Me.ValueSelection1Label.Name = "ValueSelection1Label"
        Me.ValueSelection1Label.Size = New System.Drawing.Size(230, 18)
        Me.ValueSelection1Label.TabIndex = 13
        '
        'ExpectedSelection1Label
        '
        Me.ExpectedSelection1Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedSelection1Label.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedSelection1Label.Location = New System.Drawing.Point(369, 100)
        Me.ExpectedSelection1Label.Name = "ExpectedSelection1Label"
        Me.ExpectedSelection1Label.Size = New System.Drawing.Size(200, 18)
        Me.ExpectedSelection1Label.TabIndex = 14
        Me.ExpectedSelection1Label.Visible = False
        '
        'ValueSelection2Label
        '
        Me.ValueSelection2Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueSelection2Label.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueSelection2Label.Location = New System.Drawing.Point(115, 130)
        Me.ValueSelection2Label.Name = "ValueSelection2Label"
        Me.ValueSelection2Label.Size = New System.Drawing.Size(230, 18)
        Me.ValueSelection2Label.TabIndex = 15
        '
        'ExpectedSelection2Label
        '
        Me.ExpectedSelection2Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedSelection2Label.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedSelection2Label.Location = New System.Drawing.Point(369, 130)
        Me.ExpectedSelection2Label.Name = "ExpectedSelection2Label"
        Me.ExpectedSelection2Label.Size = New System.Drawing.Size(200, 18)
        Me.ExpectedSelection2Label.TabIndex = 16
        Me.ExpectedSelection2Label.Visible = False
        '
        'ValueSelection3Label
        '
        Me.ValueSelection3Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueSelection3Label.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueSelection3Label.Location = New System.Drawing.Point(115, 160)
        Me.ValueSelection3Label.Name = "ValueSelection3Label"
        Me.ValueSelection3Label.Size = New System.Drawing.Size(230, 18)
        Me.ValueSelection3Label.TabIndex = 17
        Me.ValueSelection3Label.Visible = False
        '
        'ExpectedSelection3Label
        '
        Me.ExpectedSelection3Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedSelection3Label.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedSelection3Label.Location = New System.Drawing.Point(369, 160)
        Me.ExpectedSelection3Label.Name = "ExpectedSelection3Label"
        Me.ExpectedSelection3Label.Size = New System.Drawing.Size(200, 18)
        Me.ExpectedSelection3Label.TabIndex = 18
        Me.ExpectedSelection3Label.Visible = False
        '
        'ValueTypeLabel
        '
        Me.ValueTypeLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueTypeLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueTypeLabel.Location = New System.Drawing.Point(115, 190)
        Me.ValueTypeLabel.Name = "ValueTypeLabel"
        Me.ValueTypeLabel.Size = New System.Drawing.Size(230, 18)
        Me.ValueTypeLabel.TabIndex = 19
        '
        'ExpectedTypeLabel
        '
        Me.ExpectedTypeLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedTypeLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedTypeLabel.Location = New System.Drawing.Point(369, 190)
        Me.ExpectedTypeLabel.Name = "ExpectedTypeLabel"
        Me.ExpectedTypeLabel.Size = New System.Drawing.Size(200, 18)
        Me.ExpectedTypeLabel.TabIndex = 20
        Me.ExpectedTypeLabel.Visible = False
        '
        'ValueModusLabel
        '
        Me.ValueModusLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueModusLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueModusLabel.Location = New System.Drawing.Point(115, 220)
        Me.ValueModusLabel.Name = "ValueModusLabel"
        Me.ValueModusLabel.Size = New System.Drawing.Size(230, 18)
        Me.ValueModusLabel.TabIndex = 21
        '
        'ExpectedModusLabel
        '
        Me.ExpectedModusLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedModusLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedModusLabel.Location = New System.Drawing.Point(369, 220)
        Me.ExpectedModusLabel.Name = "ExpectedModusLabel"
        Me.ExpectedModusLabel.Size = New System.Drawing.Size(200, 18)
        Me.ExpectedModusLabel.TabIndex = 22
        Me.ExpectedModusLabel.Visible = False
        '
        'ValueOffsetLabel
        '
        Me.ValueOffsetLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueOffsetLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueOffsetLabel.Location = New System.Drawing.Point(115, 250)
        Me.ValueOffsetLabel.Name = "ValueOffsetLabel"
        Me.ValueOffsetLabel.Size = New System.Drawing.Size(230, 18)
        Me.ValueOffsetLabel.TabIndex = 23
        '
        'ExpectedOffsetLabel
        '
        Me.ExpectedOffsetLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedOffsetLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedOffsetLabel.Location = New System.Drawing.Point(369, 250)
        Me.ExpectedOffsetLabel.Name = "ExpectedOffsetLabel"
        Me.ExpectedOffsetLabel.Size = New System.Drawing.Size(200, 18)
        Me.ExpectedOffsetLabel.TabIndex = 24
        Me.ExpectedOffsetLabel.Visible = False
        '
        'UseOffsetLabel
        '
        Me.UseOffsetLabel.AutoSize = True
        Me.UseOffsetLabel.Location = New System.Drawing.Point(16, 282)
        Me.UseOffsetLabel.Name = "UseOffsetLabel"
        Me.UseOffsetLabel.Size = New System.Drawing.Size(100, 13)
        Me.UseOffsetLabel.TabIndex = 25
        Me.UseOffsetLabel.Text = "Offset verwenden"
        '
        'ValueOffsetCheckBox
        '
        Me.ValueOffsetCheckBox.Location = New System.Drawing.Point(115, 282)
        Me.ValueOffsetCheckBox.Name = "ValueOffsetCheckBox"
        Me.ValueOffsetCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ValueOffsetCheckBox.TabIndex = 26
        Me.ValueOffsetCheckBox.UseVisualStyleBackColor = True
        '
        'ExpectedOffsetCheckBox
        '
        Me.ExpectedOffsetCheckBox.Location = New System.Drawing.Point(369, 282)
        Me.ExpectedOffsetCheckBox.Name = "ExpectedOffsetCheckBox"
        Me.ExpectedOffsetCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ExpectedOffsetCheckBox.TabIndex = 27
        Me.ExpectedOffsetCheckBox.UseVisualStyleBackColor = True
        Me.ExpectedOffsetCheckBox.Visible = False
        '
        'LimitsLabel
        '
        Me.LimitsLabel.AutoSize = True
        Me.LimitsLabel.Location = New System.Drawing.Point(16, 312)
        Me.LimitsLabel.Name = "LimitsLabel"
        Me.LimitsLabel.Size = New System.Drawing.Size(64, 13)
        Me.LimitsLabel.TabIndex = 28
        Me.LimitsLabel.Text = "Grenzwerte"
        '
        'MaxLabel
        '
        Me.MaxLabel.AutoSize = True
        Me.MaxLabel.Location = New System.Drawing.Point(32, 340)
        Me.MaxLabel.Name = "MaxLabel"
        Me.MaxLabel.Size = New System.Drawing.Size(46, 13)
        Me.MaxLabel.TabIndex = 29
        Me.MaxLabel.Text = "Maximum"
        '
        'ValueMaxCheckBox
        '
        Me.ValueMaxCheckBox.Location = New System.Drawing.Point(115, 342)
        Me.ValueMaxCheckBox.Name = "ValueMaxCheckBox"
        Me.ValueMaxCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ValueMaxCheckBox.TabIndex = 30
        Me.ValueMaxCheckBox.UseVisualStyleBackColor = True
        '
        'ValueMaxValueLabel
        '
        Me.ValueMaxValueLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueMaxValueLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueMaxValueLabel.Location = New System.Drawing.Point(140, 340)
        Me.ValueMaxValueLabel.Name = "ValueMaxValueLabel"
        Me.ValueMaxValueLabel.Size = New System.Drawing.Size(205, 18)
        Me.ValueMaxValueLabel.TabIndex = 31
        '
        'ExpectedMaxCheckBox
        '
        Me.ExpectedMaxCheckBox.Location = New System.Drawing.Point(369, 342)
        Me.ExpectedMaxCheckBox.Name = "ExpectedMaxCheckBox"
        Me.ExpectedMaxCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ExpectedMaxCheckBox.TabIndex = 32
        Me.ExpectedMaxCheckBox.UseVisualStyleBackColor = True
        Me.ExpectedMaxCheckBox.Visible = False
        '
        'ExpectedMaxValueLabel
        '
        Me.ExpectedMaxValueLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedMaxValueLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedMaxValueLabel.Location = New System.Drawing.Point(394, 340)
        Me.ExpectedMaxValueLabel.Name = "ExpectedMaxValueLabel"
        Me.ExpectedMaxValueLabel.Size = New System.Drawing.Size(175, 18)
        Me.ExpectedMaxValueLabel.TabIndex = 33
        Me.ExpectedMaxValueLabel.Visible = False
        '
        'MinLabel
        '
        Me.MinLabel.AutoSize = True
        Me.MinLabel.Location = New System.Drawing.Point(32, 370)
        Me.MinLabel.Name = "MinLabel"
        Me.MinLabel.Size = New System.Drawing.Size(46, 13)
        Me.MinLabel.TabIndex = 34
        Me.MinLabel.Text = "Minimum"
        '
        'ValueMinCheckBox
        '
        Me.ValueMinCheckBox.Location = New System.Drawing.Point(115, 372)
        Me.ValueMinCheckBox.Name = "ValueMinCheckBox"
        Me.ValueMinCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ValueMinCheckBox.TabIndex = 35
        Me.ValueMinCheckBox.UseVisualStyleBackColor = True
        '
        'ValueMinValueLabel
        '
        Me.ValueMinValueLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueMinValueLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueMinValueLabel.Location = New System.Drawing.Point(140, 370)
        Me.ValueMinValueLabel.Name = "ValueMinValueLabel"
        Me.ValueMinValueLabel.Size = New System.Drawing.Size(205, 18)
        Me.ValueMinValueLabel.TabIndex = 36
        '
        'ExpectedMinCheckBox
        '
        Me.ExpectedMinCheckBox.Location = New System.Drawing.Point(369, 372)
        Me.ExpectedMinCheckBox.Name = "ExpectedMinCheckBox"
        Me.ExpectedMinCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ExpectedMinCheckBox.TabIndex = 37
        Me.ExpectedMinCheckBox.UseVisualStyleBackColor = True
        Me.ExpectedMinCheckBox.Visible = False
        '
        'ExpectedMinValueLabel
        '
        Me.ExpectedMinValueLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedMinValueLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedMinValueLabel.Location = New System.Drawing.Point(394, 370)
        Me.ExpectedMinValueLabel.Name = "ExpectedMinValueLabel"
        Me.ExpectedMinValueLabel.Size = New System.Drawing.Size(175, 18)
        Me.ExpectedMinValueLabel.TabIndex = 38
        Me.ExpectedMinValueLabel.Visible = False
        '
        'ConstraintErrorLabel
        '
        Me.ConstraintErrorLabel.BackColor = System.Drawing.Color.Yellow
        Me.ConstraintErrorLabel.Location = New System.Drawing.Point(20, 402)
        Me.ConstraintErrorLabel.Name = "ConstraintErrorLabel"
        Me.ConstraintErrorLabel.Size = New System.Drawing.Size(550, 28)
        Me.ConstraintErrorLabel.TabIndex = 39
        Me.ConstraintErrorLabel.Text = "Label1"
        Me.ConstraintErrorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ConstraintErrorLabel.Visible = False
        '
        'ConstraintUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ConstraintErrorLabel)
        Me.Controls.Add(Me.ExpectedMinValueLabel)
        Me.Controls.Add(Me.ExpectedMinCheckBox)
        Me.Controls.Add(Me.ValueMinValueLabel)
        Me.Controls.Add(Me.ValueMinCheckBox)
        Me.Controls.Add(Me.MinLabel)
        Me.Controls.Add(Me.ExpectedMaxValueLabel)
        Me.Controls.Add(Me.ExpectedMaxCheckBox)
        Me.Controls.Add(Me.ValueMaxValueLabel)
        Me.Controls.Add(Me.ValueMaxCheckBox)
        Me.Controls.Add(Me.MaxLabel)
        Me.Controls.Add(Me.LimitsLabel)
        Me.Controls.Add(Me.ExpectedOffsetCheckBox)
        Me.Controls.Add(Me.ValueOffsetCheckBox)
        Me.Controls.Add(Me.UseOffsetLabel)
        Me.Controls.Add(Me.ExpectedOffsetLabel)
        Me.Controls.Add(Me.ValueOffsetLabel)
        Me.Controls.Add(Me.ExpectedModusLabel)
        Me.Controls.Add(Me.ValueModusLabel)
        Me.Controls.Add(Me.ExpectedTypeLabel)
        Me.Controls.Add(Me.ValueTypeLabel)
        Me.Controls.Add(Me.ExpectedSelection3Label)
        Me.Controls.Add(Me.ValueSelection3Label)
        Me.Controls.Add(Me.ExpectedSelection2Label)
        Me.Controls.Add(Me.ValueSelection2Label)
        Me.Controls.Add(Me.ExpectedSelection1Label)
        Me.Controls.Add(Me.ValueSelection1Label)
        Me.Controls.Add(Me.ExpectedNameLabel)
        Me.Controls.Add(Me.ValueNameLabel)
        Me.Controls.Add(Me.ValueInventorNameLabel)
        Me.Controls.Add(Me.OffsetLabel)
        Me.Controls.Add(Me.ModusLabel)
        Me.Controls.Add(Me.TypeLabel)
        Me.Controls.Add(Me.Selection3Label)
        Me.Controls.Add(Me.Selection2Label)
        Me.Controls.Add(Me.Selection1Label)
        Me.Controls.Add(Me.NameLabel)
        Me.Controls.Add(Me.ConstraintLabel)
        Me.Controls.Add(Me.ExpectedLabel)
        Me.Controls.Add(Me.ValuesLabel)
        Me.Name = "ConstraintUserControl"
        Me.Size = New System.Drawing.Size(590, 440)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ValuesLabel As Windows.Forms.Label
    Friend WithEvents ExpectedLabel As Windows.Forms.Label
    Friend WithEvents ConstraintLabel As Windows.Forms.Label
    Friend WithEvents NameLabel As Windows.Forms.Label
    Friend WithEvents Selection1Label As Windows.Forms.Label
    Friend WithEvents Selection2Label As Windows.Forms.Label
    Friend WithEvents Selection3Label As Windows.Forms.Label
    Friend WithEvents TypeLabel As Windows.Forms.Label
    Friend WithEvents ModusLabel As Windows.Forms.Label
    Friend WithEvents OffsetLabel As Windows.Forms.Label
    Friend WithEvents ValueInventorNameLabel As Windows.Forms.Label
    Friend WithEvents ValueNameLabel As Windows.Forms.Label
    Friend WithEvents ExpectedNameLabel As Windows.Forms.Label
    Friend WithEvents ValueSelection1Label As Windows.Forms.Label
    Friend WithEvents ExpectedSelection1Label As Windows.Forms.Label
    Friend WithEvents ValueSelection2Label As Windows.Forms.Label
    Friend WithEvents ExpectedSelection2Label As Windows.Forms.Label
    Friend WithEvents ValueSelection3Label As Windows.Forms.Label
    Friend WithEvents ExpectedSelection3Label As Windows.Forms.Label
    Friend WithEvents ValueTypeLabel As Windows.Forms.Label
    Friend WithEvents ExpectedTypeLabel As Windows.Forms.Label
    Friend WithEvents ValueModusLabel As Windows.Forms.Label
    Friend WithEvents ExpectedModusLabel As Windows.Forms.Label
    Friend WithEvents ValueOffsetLabel As Windows.Forms.Label
    Friend WithEvents ExpectedOffsetLabel As Windows.Forms.Label
    Friend WithEvents UseOffsetLabel As Windows.Forms.Label
    Friend WithEvents ValueOffsetCheckBox As Windows.Forms.CheckBox
    Friend WithEvents ExpectedOffsetCheckBox As Windows.Forms.CheckBox
    Friend WithEvents LimitsLabel As Windows.Forms.Label
    Friend WithEvents MaxLabel As Windows.Forms.Label
    Friend WithEvents ValueMaxCheckBox As Windows.Forms.CheckBox
    Friend WithEvents ValueMaxValueLabel As Windows.Forms.Label
    Friend WithEvents ExpectedMaxCheckBox As Windows.Forms.CheckBox
    Friend WithEvents ExpectedMaxValueLabel As Windows.Forms.Label
    Friend WithEvents MinLabel As Windows.Forms.Label
    Friend WithEvents ValueMinCheckBox As Windows.Forms.CheckBox
    Friend WithEvents ValueMinValueLabel As Windows.Forms.Label
    Friend WithEvents ExpectedMinCheckBox As Windows.Forms.CheckBox
    Friend WithEvents ExpectedMinValueLabel As Windows.Forms.Label
    Friend WithEvents ConstraintErrorLabel As Windows.Forms.Label
End Class
