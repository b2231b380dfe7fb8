<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ComponentUserControl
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
        Me.ComponentLabel = New System.Windows.Forms.Label()
        Me.ValuesLabel = New System.Windows.Forms.Label()
        Me.ExpectedLabel = New System.Windows.Forms.Label()
        Me.TypeLabel = New System.Windows.Forms.Label()
        Me.FlexibleLabel = New System.Windows.Forms.Label()
        Me.FixedLabel = New System.Windows.Forms.Label()
        Me.ValueFlexibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExpectedFlexibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.ExpectedAdaptiveCheckBox = New System.Windows.Forms.CheckBox()
        Me.ValueAdaptiveCheckBox = New System.Windows.Forms.CheckBox()
        Me.AdaptiveLabel = New System.Windows.Forms.Label()
        Me.ExpectedNameLabel = New System.Windows.Forms.Label()
        Me.ValueNameLabel = New System.Windows.Forms.Label()
        Me.ValueTypeLabel = New System.Windows.Forms.Label()
        Me.ValueFixedLabel = New System.Windows.Forms.Label()
        Me.ExpectedTypeLabel = New System.Windows.Forms.Label()
        Me.ExpectedFixedLabel = New System.Windows.Forms.Label()
        Me.ComponentErrorLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ComponentLabel
        '
        Me.ComponentLabel.AutoSize = True
        Me.ComponentLabel.Location = New System.Drawing.Point(16, 45)
        Me.ComponentLabel.Name = "ComponentLabel"
        Me.ComponentLabel.Size = New System.Drawing.Size(67, 13)
        Me.ComponentLabel.TabIndex = 0
        Me.ComponentLabel.Text = "Komponente"
        '
        'ValuesLabel
        '
        Me.ValuesLabel.AutoSize = True
        Me.ValuesLabel.Location = New System.Drawing.Point(109, 11)
        Me.ValuesLabel.Name = "ValuesLabel"
        Me.ValuesLabel.Size = New System.Drawing.Size(36, 13)
        Me.ValuesLabel.TabIndex = 1
        Me.ValuesLabel.Text = "Werte"
        '
        'ExpectedLabel
        '
        Me.ExpectedLabel.AutoSize = True
        Me.ExpectedLabel.Location = New System.Drawing.Point(303, 11)
        Me.ExpectedLabel.Name = "ExpectedLabel"
        Me.ExpectedLabel.Size = New System.Drawing.Size(46, 13)
        Me.ExpectedLabel.TabIndex = 2
        Me.ExpectedLabel.Text = "Erwartet"
        '
        'TypeLabel
        '
        Me.TypeLabel.AutoSize = True
        Me.TypeLabel.Location = New System.Drawing.Point(16, 82)
        Me.TypeLabel.Name = "TypeLabel"
        Me.TypeLabel.Size = New System.Drawing.Size(25, 13)
        Me.TypeLabel.TabIndex = 5
        Me.TypeLabel.Text = "Typ"
        '
        'FlexibleLabel
        '
        Me.FlexibleLabel.AutoSize = True
        Me.FlexibleLabel.Location = New System.Drawing.Point(16, 160)
        Me.FlexibleLabel.Name = "FlexibleLabel"
        Me.FlexibleLabel.Size = New System.Drawing.Size(42, 13)
        Me.FlexibleLabel.TabIndex = 8
        Me.FlexibleLabel.Text = "Flexibel"
        '
        'FixedLabel
        '
        Me.FixedLabel.AutoSize = True
        Me.FixedLabel.Location = New System.Drawing.Point(16, 122)
        Me.FixedLabel.Name = "FixedLabel"
        Me.FixedLabel.Size = New System.Drawing.Size(34, 13)
        Me.FixedLabel.TabIndex = 9
        Me.FixedLabel.Text = "Fixiert"
        '
        'ValueFlexibleCheckBox
        '
        Me.ValueFlexibleCheckBox.AutoSize = True
        Me.ValueFlexibleCheckBox.Enabled = False
        Me.ValueFlexibleCheckBox.Location = New System.Drawing.Point(112, 158)
        Me.ValueFlexibleCheckBox.Name = "ValueFlexibleCheckBox"
        Me.ValueFlexibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ValueFlexibleCheckBox.TabIndex = 12
        Me.ValueFlexibleCheckBox.UseVisualStyleBackColor = True
        '
        'ExpectedFlexibleCheckBox
        '
        Me.ExpectedFlexibleCheckBox.AutoSize = True
        Me.ExpectedFlexibleCheckBox.BackColor = System.Drawing.Color.Lime
        Me.ExpectedFlexibleCheckBox.Enabled = False
        Me.ExpectedFlexibleCheckBox.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedFlexibleCheckBox.Location = New System.Drawing.Point(306, 158)
        Me.ExpectedFlexibleCheckBox.Name = "ExpectedFlexibleCheckBox"
        Me.ExpectedFlexibleCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ExpectedFlexibleCheckBox.TabIndex = 13
        Me.ExpectedFlexibleCheckBox.UseVisualStyleBackColor = False
        Me.ExpectedFlexibleCheckBox.Visible = False
        '
        'ExpectedAdaptiveCheckBox
        '
        Me.ExpectedAdaptiveCheckBox.AutoSize = True
        Me.ExpectedAdaptiveCheckBox.BackColor = System.Drawing.Color.Lime
        Me.ExpectedAdaptiveCheckBox.Enabled = False
        Me.ExpectedAdaptiveCheckBox.Location = New System.Drawing.Point(306, 197)
        Me.ExpectedAdaptiveCheckBox.Name = "ExpectedAdaptiveCheckBox"
        Me.ExpectedAdaptiveCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ExpectedAdaptiveCheckBox.TabIndex = 16
        Me.ExpectedAdaptiveCheckBox.UseVisualStyleBackColor = False
        Me.ExpectedAdaptiveCheckBox.Visible = False
        '
        'ValueAdaptiveCheckBox
        '
        Me.ValueAdaptiveCheckBox.AutoSize = True
        Me.ValueAdaptiveCheckBox.Enabled = False
        Me.ValueAdaptiveCheckBox.Location = New System.Drawing.Point(112, 197)
        Me.ValueAdaptiveCheckBox.Name = "ValueAdaptiveCheckBox"
        Me.ValueAdaptiveCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.ValueAdaptiveCheckBox.TabIndex = 15
        Me.ValueAdaptiveCheckBox.UseVisualStyleBackColor = True
        '
        'AdaptiveLabel
        '
        Me.AdaptiveLabel.AutoSize = True
        Me.AdaptiveLabel.Location = New System.Drawing.Point(16, 199)
        Me.AdaptiveLabel.Name = "AdaptiveLabel"
        Me.AdaptiveLabel.Size = New System.Drawing.Size(43, 13)
        Me.AdaptiveLabel.TabIndex = 14
        Me.AdaptiveLabel.Text = "Adaptiv"
        '
        'ExpectedNameLabel
        '
        Me.ExpectedNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedNameLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedNameLabel.Location = New System.Drawing.Point(306, 40)
        Me.ExpectedNameLabel.Name = "ExpectedNameLabel"
        Me.ExpectedNameLabel.Size = New System.Drawing.Size(153, 18)
        Me.ExpectedNameLabel.TabIndex = 17
        Me.ExpectedNameLabel.Visible = False
        '
        'ValueNameLabel
        '
        Me.ValueNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueNameLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueNameLabel.Location = New System.Drawing.Point(112, 40)
        Me.ValueNameLabel.Name = "ValueNameLabel"
        Me.ValueNameLabel.Size = New System.Drawing.Size(138, 18)
        Me.ValueNameLabel.TabIndex = 18
        '
        'ValueTypeLabel
        '
        Me.ValueTypeLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueTypeLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueTypeLabel.Location = New System.Drawing.Point(112, 77)
        Me.ValueTypeLabel.Name = "ValueTypeLabel"
        Me.ValueTypeLabel.Size = New System.Drawing.Size(138, 18)
        Me.ValueTypeLabel.TabIndex = 20
        '
        'ValueFixedLabel
        '
        Me.ValueFixedLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueFixedLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueFixedLabel.Location = New System.Drawing.Point(112, 117)
        Me.ValueFixedLabel.Name = "ValueFixedLabel"
        Me.ValueFixedLabel.Size = New System.Drawing.Size(138, 18)
        Me.ValueFixedLabel.TabIndex = 21
        '
        'ExpectedTypeLabel
        '
        Me.ExpectedTypeLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedTypeLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedTypeLabel.Location = New System.Drawing.Point(306, 77)
        Me.ExpectedTypeLabel.Name = "ExpectedTypeLabel"
        Me.ExpectedTypeLabel.Size = New System.Drawing.Size(153, 18)
        Me.ExpectedTypeLabel.TabIndex = 22
        Me.ExpectedTypeLabel.Visible = False
        '
        'ExpectedFixedLabel
        '
        Me.ExpectedFixedLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedFixedLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedFixedLabel.Location = New System.Drawing.Point(306, 117)
        Me.ExpectedFixedLabel.Name = "ExpectedFixedLabel"
        Me.ExpectedFixedLabel.Size = New System.Drawing.Size(153, 18)
        Me.ExpectedFixedLabel.TabIndex = 23
        Me.ExpectedFixedLabel.Visible = False
        '
        'ComponentErrorLabel
        '
        Me.ComponentErrorLabel.BackColor = System.Drawing.Color.Yellow
        Me.ComponentErrorLabel.Location = New System.Drawing.Point(20, 235)
        Me.ComponentErrorLabel.Name = "ComponentErrorLabel"
        Me.ComponentErrorLabel.Size = New System.Drawing.Size(439, 28)
        Me.ComponentErrorLabel.TabIndex = 24
        Me.ComponentErrorLabel.Text = "Label1"
        Me.ComponentErrorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ComponentErrorLabel.Visible = False
        '
        'ComponentUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ComponentErrorLabel)
        Me.Controls.Add(Me.ExpectedFixedLabel)
        Me.Controls.Add(Me.ExpectedTypeLabel)
        Me.Controls.Add(Me.ValueFixedLabel)
        Me.Controls.Add(Me.ValueTypeLabel)
        Me.Controls.Add(Me.ValueNameLabel)
        Me.Controls.Add(Me.ExpectedNameLabel)
        Me.Controls.Add(Me.ExpectedAdaptiveCheckBox)
        Me.Controls.Add(Me.ValueAdaptiveCheckBox)
        Me.Controls.Add(Me.AdaptiveLabel)
        Me.Controls.Add(Me.ExpectedFlexibleCheckBox)
        Me.Controls.Add(Me.ValueFlexibleCheckBox)
        Me.Controls.Add(Me.FixedLabel)
        Me.Controls.Add(Me.FlexibleLabel)
        Me.Controls.Add(Me.TypeLabel)
        Me.Controls.Add(Me.ExpectedLabel)
        Me.Controls.Add(Me.ValuesLabel)
        Me.Controls.Add(Me.ComponentLabel)
        Me.Name = "ComponentUserControl"
        Me.Size = New System.Drawing.Size(484, 279)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ComponentLabel As Windows.Forms.Label
    Friend WithEvents ValuesLabel As Windows.Forms.Label
    Friend WithEvents ExpectedLabel As Windows.Forms.Label
    Friend WithEvents TypeLabel As Windows.Forms.Label
    Friend WithEvents FlexibleLabel As Windows.Forms.Label
    Friend WithEvents FixedLabel As Windows.Forms.Label
    Friend WithEvents ValueFlexibleCheckBox As Windows.Forms.CheckBox
    Friend WithEvents ExpectedFlexibleCheckBox As Windows.Forms.CheckBox
    Friend WithEvents ExpectedAdaptiveCheckBox As Windows.Forms.CheckBox
    Friend WithEvents ValueAdaptiveCheckBox As Windows.Forms.CheckBox
    Friend WithEvents AdaptiveLabel As Windows.Forms.Label
    Friend WithEvents ExpectedNameLabel As Windows.Forms.Label
    Friend WithEvents ValueNameLabel As Windows.Forms.Label
    Friend WithEvents ValueTypeLabel As Windows.Forms.Label
    Friend WithEvents ValueFixedLabel As Windows.Forms.Label
    Friend WithEvents ExpectedTypeLabel As Windows.Forms.Label
    Friend WithEvents ExpectedFixedLabel As Windows.Forms.Label
    Friend WithEvents ComponentErrorLabel As Windows.Forms.Label
End Class
