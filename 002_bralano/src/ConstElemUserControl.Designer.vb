<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConstElemUserControl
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
        Me.ExpectedYLabel = New System.Windows.Forms.Label
        Me.ExpectedXLabel = New System.Windows.Forms.Label
        Me.ValueYLabel = New System.Windows.Forms.Label
        Me.ValueXLabel = New System.Windows.Forms.Label
        Me.ValueNameLabel = New System.Windows.Forms.Label
        Me.ExpectedNameLabel = New System.Windows.Forms.Label
        Me.YLabel = New System.Windows.Forms.Label
        Me.XLabel = New System.Windows.Forms.Label
        Me.ExpectedLabel = New System.Windows.Forms.Label
        Me.ValuesLabel = New System.Windows.Forms.Label
        Me.ConstElemLabel = New System.Windows.Forms.Label
        Me.ExpectedZLabel = New System.Windows.Forms.Label
        Me.ValueZLabel = New System.Windows.Forms.Label
        Me.ZLabel = New System.Windows.Forms.Label
        Me.OriginLabel = New System.Windows.Forms.Label
        Me.RotatingAngleLabel = New System.Windows.Forms.Label
        Me.ExpectedZRotatingAngleLabel = New System.Windows.Forms.Label
        Me.ValueZRotatingAngleLabel = New System.Windows.Forms.Label
        Me.ZRotatingAngleLabel = New System.Windows.Forms.Label
        Me.ExpectedYRotatingAngleLabel = New System.Windows.Forms.Label
        Me.ExpectedXRotatingAngleLabel = New System.Windows.Forms.Label
        Me.ValueYRotatingAngleLabel = New System.Windows.Forms.Label
        Me.ValueXRotatingAngleLabel = New System.Windows.Forms.Label
        Me.YRotatingAngleLabel = New System.Windows.Forms.Label
        Me.XRotatingAngleLabel = New System.Windows.Forms.Label
        Me.ConstElemErrorLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ExpectedYLabel
        '
        Me.ExpectedYLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedYLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedYLabel.Location = New System.Drawing.Point(369, 151)
        Me.ExpectedYLabel.Name = "ExpectedYLabel"
        Me.ExpectedYLabel.Size = New System.Drawing.Size(114, 18)
        Me.ExpectedYLabel.TabIndex = 40
        Me.ExpectedYLabel.Visible = False
        '
        'ExpectedXLabel
        '
        Me.ExpectedXLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedXLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedXLabel.Location = New System.Drawing.Point(369, 110)
        Me.ExpectedXLabel.Name = "ExpectedXLabel"
        Me.ExpectedXLabel.Size = New System.Drawing.Size(114, 18)
        Me.ExpectedXLabel.TabIndex = 39
        Me.ExpectedXLabel.Visible = False
        '
        'ValueYLabel
        '
        Me.ValueYLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueYLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueYLabel.Location = New System.Drawing.Point(115, 150)
        Me.ValueYLabel.Name = "ValueYLabel"
        Me.ValueYLabel.Size = New System.Drawing.Size(114, 18)
        Me.ValueYLabel.TabIndex = 38
        '
        'ValueXLabel
        '
        Me.ValueXLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueXLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueXLabel.Location = New System.Drawing.Point(115, 110)
        Me.ValueXLabel.Name = "ValueXLabel"
        Me.ValueXLabel.Size = New System.Drawing.Size(114, 18)
        Me.ValueXLabel.TabIndex = 37
        '
        'ValueNameLabel
        '
        Me.ValueNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueNameLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueNameLabel.Location = New System.Drawing.Point(115, 46)
        Me.ValueNameLabel.Name = "ValueNameLabel"
        Me.ValueNameLabel.Size = New System.Drawing.Size(195, 18)
        Me.ValueNameLabel.TabIndex = 36
        '
        'ExpectedNameLabel
        '
        Me.ExpectedNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedNameLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedNameLabel.Location = New System.Drawing.Point(369, 46)
        Me.ExpectedNameLabel.Name = "ExpectedNameLabel"
        Me.ExpectedNameLabel.Size = New System.Drawing.Size(195, 18)
        Me.ExpectedNameLabel.TabIndex = 35
        Me.ExpectedNameLabel.Visible = False
        '
        'YLabel
        '
        Me.YLabel.AutoSize = True
        Me.YLabel.Location = New System.Drawing.Point(33, 151)
        Me.YLabel.Name = "YLabel"
        Me.YLabel.Size = New System.Drawing.Size(14, 13)
        Me.YLabel.TabIndex = 29
        Me.YLabel.Text = "Y"
        '
        'XLabel
        '
        Me.XLabel.AutoSize = True
        Me.XLabel.Location = New System.Drawing.Point(33, 115)
        Me.XLabel.Name = "XLabel"
        Me.XLabel.Size = New System.Drawing.Size(14, 13)
        Me.XLabel.TabIndex = 27
        Me.XLabel.Text = "X"
        '
        'ExpectedLabel
        '
        Me.ExpectedLabel.AutoSize = True
        Me.ExpectedLabel.Location = New System.Drawing.Point(369, 17)
        Me.ExpectedLabel.Name = "ExpectedLabel"
        Me.ExpectedLabel.Size = New System.Drawing.Size(46, 13)
        Me.ExpectedLabel.TabIndex = 26
        Me.ExpectedLabel.Text = "Erwartet"
        '
        'ValuesLabel
        '
        Me.ValuesLabel.AutoSize = True
        Me.ValuesLabel.Location = New System.Drawing.Point(112, 17)
        Me.ValuesLabel.Name = "ValuesLabel"
        Me.ValuesLabel.Size = New System.Drawing.Size(36, 13)
        Me.ValuesLabel.TabIndex = 25
        Me.ValuesLabel.Text = "Werte"
        '
        'ConstElemLabel
        '
        Me.ConstElemLabel.AutoSize = True
        Me.ConstElemLabel.Location = New System.Drawing.Point(19, 51)
        Me.ConstElemLabel.Name = "ConstElemLabel"
        Me.ConstElemLabel.Size = New System.Drawing.Size(28, 13)
        Me.ConstElemLabel.TabIndex = 24
        Me.ConstElemLabel.Text = "BKS"
        '
        'ExpectedZLabel
        '
        Me.ExpectedZLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedZLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedZLabel.Location = New System.Drawing.Point(369, 183)
        Me.ExpectedZLabel.Name = "ExpectedZLabel"
        Me.ExpectedZLabel.Size = New System.Drawing.Size(114, 18)
        Me.ExpectedZLabel.TabIndex = 45
        Me.ExpectedZLabel.Visible = False
        '
        'ValueZLabel
        '
        Me.ValueZLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueZLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueZLabel.Location = New System.Drawing.Point(115, 183)
        Me.ValueZLabel.Name = "ValueZLabel"
        Me.ValueZLabel.Size = New System.Drawing.Size(114, 18)
        Me.ValueZLabel.TabIndex = 43
        '
        'ZLabel
        '
        Me.ZLabel.AutoSize = True
        Me.ZLabel.Location = New System.Drawing.Point(33, 188)
        Me.ZLabel.Name = "ZLabel"
        Me.ZLabel.Size = New System.Drawing.Size(14, 13)
        Me.ZLabel.TabIndex = 41
        Me.ZLabel.Text = "Z"
        '
        'OriginLabel
        '
        Me.OriginLabel.AutoSize = True
        Me.OriginLabel.Location = New System.Drawing.Point(19, 85)
        Me.OriginLabel.Name = "OriginLabel"
        Me.OriginLabel.Size = New System.Drawing.Size(50, 13)
        Me.OriginLabel.TabIndex = 53
        Me.OriginLabel.Text = "Ursprung"
        '
        'RotatingAngleLabel
        '
        Me.RotatingAngleLabel.AutoSize = True
        Me.RotatingAngleLabel.Location = New System.Drawing.Point(19, 223)
        Me.RotatingAngleLabel.Name = "RotatingAngleLabel"
        Me.RotatingAngleLabel.Size = New System.Drawing.Size(79, 13)
        Me.RotatingAngleLabel.TabIndex = 63
        Me.RotatingAngleLabel.Text = "Drehwinkelsatz"
        '
        'ExpectedZRotatingAngleLabel
        '
        Me.ExpectedZRotatingAngleLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedZRotatingAngleLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedZRotatingAngleLabel.Location = New System.Drawing.Point(369, 321)
        Me.ExpectedZRotatingAngleLabel.Name = "ExpectedZRotatingAngleLabel"
        Me.ExpectedZRotatingAngleLabel.Size = New System.Drawing.Size(114, 18)
        Me.ExpectedZRotatingAngleLabel.TabIndex = 62
        Me.ExpectedZRotatingAngleLabel.Visible = False
        '
        'ValueZRotatingAngleLabel
        '
        Me.ValueZRotatingAngleLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueZRotatingAngleLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueZRotatingAngleLabel.Location = New System.Drawing.Point(115, 321)
        Me.ValueZRotatingAngleLabel.Name = "ValueZRotatingAngleLabel"
        Me.ValueZRotatingAngleLabel.Size = New System.Drawing.Size(114, 18)
        Me.ValueZRotatingAngleLabel.TabIndex = 61
        '
        'ZRotatingAngleLabel
        '
        Me.ZRotatingAngleLabel.AutoSize = True
        Me.ZRotatingAngleLabel.Location = New System.Drawing.Point(33, 326)
        Me.ZRotatingAngleLabel.Name = "ZRotatingAngleLabel"
        Me.ZRotatingAngleLabel.Size = New System.Drawing.Size(14, 13)
        Me.ZRotatingAngleLabel.TabIndex = 60
        Me.ZRotatingAngleLabel.Text = "Z"
        '
        'ExpectedYRotatingAngleLabel
        '
        Me.ExpectedYRotatingAngleLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedYRotatingAngleLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedYRotatingAngleLabel.Location = New System.Drawing.Point(369, 288)
        Me.ExpectedYRotatingAngleLabel.Name = "ExpectedYRotatingAngleLabel"
        Me.ExpectedYRotatingAngleLabel.Size = New System.Drawing.Size(114, 18)
        Me.ExpectedYRotatingAngleLabel.TabIndex = 59
        Me.ExpectedYRotatingAngleLabel.Visible = False
        '
        'ExpectedXRotatingAngleLabel
        '
        Me.ExpectedXRotatingAngleLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ExpectedXRotatingAngleLabel.ForeColor = System.Drawing.Color.Lime
        Me.ExpectedXRotatingAngleLabel.Location = New System.Drawing.Point(369, 248)
        Me.ExpectedXRotatingAngleLabel.Name = "ExpectedXRotatingAngleLabel"
        Me.ExpectedXRotatingAngleLabel.Size = New System.Drawing.Size(114, 18)
        Me.ExpectedXRotatingAngleLabel.TabIndex = 58
        Me.ExpectedXRotatingAngleLabel.Visible = False
        '
        'ValueYRotatingAngleLabel
        '
        Me.ValueYRotatingAngleLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueYRotatingAngleLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueYRotatingAngleLabel.Location = New System.Drawing.Point(115, 288)
        Me.ValueYRotatingAngleLabel.Name = "ValueYRotatingAngleLabel"
        Me.ValueYRotatingAngleLabel.Size = New System.Drawing.Size(114, 18)
        Me.ValueYRotatingAngleLabel.TabIndex = 57
        '
        'ValueXRotatingAngleLabel
        '
        Me.ValueXRotatingAngleLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ValueXRotatingAngleLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ValueXRotatingAngleLabel.Location = New System.Drawing.Point(115, 248)
        Me.ValueXRotatingAngleLabel.Name = "ValueXRotatingAngleLabel"
        Me.ValueXRotatingAngleLabel.Size = New System.Drawing.Size(114, 18)
        Me.ValueXRotatingAngleLabel.TabIndex = 56
        '
        'YRotatingAngleLabel
        '
        Me.YRotatingAngleLabel.AutoSize = True
        Me.YRotatingAngleLabel.Location = New System.Drawing.Point(33, 289)
        Me.YRotatingAngleLabel.Name = "YRotatingAngleLabel"
        Me.YRotatingAngleLabel.Size = New System.Drawing.Size(14, 13)
        Me.YRotatingAngleLabel.TabIndex = 55
        Me.YRotatingAngleLabel.Text = "Y"
        '
        'XRotatingAngleLabel
        '
        Me.XRotatingAngleLabel.AutoSize = True
        Me.XRotatingAngleLabel.Location = New System.Drawing.Point(33, 253)
        Me.XRotatingAngleLabel.Name = "XRotatingAngleLabel"
        Me.XRotatingAngleLabel.Size = New System.Drawing.Size(14, 13)
        Me.XRotatingAngleLabel.TabIndex = 54
        Me.XRotatingAngleLabel.Text = "X"
        '
        'ConstElemErrorLabel
        '
        Me.ConstElemErrorLabel.BackColor = System.Drawing.Color.Yellow
        Me.ConstElemErrorLabel.Location = New System.Drawing.Point(19, 355)
        Me.ConstElemErrorLabel.Name = "ConstElemErrorLabel"
        Me.ConstElemErrorLabel.Size = New System.Drawing.Size(545, 26)
        Me.ConstElemErrorLabel.TabIndex = 64
        Me.ConstElemErrorLabel.Text = "Fehlertext"
        Me.ConstElemErrorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ConstElemErrorLabel.Visible = False
        '
        'ConstElemUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ConstElemErrorLabel)
        Me.Controls.Add(Me.RotatingAngleLabel)
        Me.Controls.Add(Me.ExpectedZRotatingAngleLabel)
        Me.Controls.Add(Me.ValueZRotatingAngleLabel)
        Me.Controls.Add(Me.ZRotatingAngleLabel)
        Me.Controls.Add(Me.ExpectedYRotatingAngleLabel)
        Me.Controls.Add(Me.ExpectedXRotatingAngleLabel)
        Me.Controls.Add(Me.ValueYRotatingAngleLabel)
        Me.Controls.Add(Me.ValueXRotatingAngleLabel)
        Me.Controls.Add(Me.YRotatingAngleLabel)
        Me.Controls.Add(Me.XRotatingAngleLabel)
        Me.Controls.Add(Me.OriginLabel)
        Me.Controls.Add(Me.ExpectedZLabel)
        Me.Controls.Add(Me.ValueZLabel)
        Me.Controls.Add(Me.ZLabel)
        Me.Controls.Add(Me.ExpectedYLabel)
        Me.Controls.Add(Me.ExpectedXLabel)
        Me.Controls.Add(Me.ValueYLabel)
        Me.Controls.Add(Me.ValueXLabel)
        Me.Controls.Add(Me.ValueNameLabel)
        Me.Controls.Add(Me.ExpectedNameLabel)
        Me.Controls.Add(Me.YLabel)
        Me.Controls.Add(Me.XLabel)
        Me.Controls.Add(Me.ExpectedLabel)
        Me.Controls.Add(Me.ValuesLabel)
        Me.Controls.Add(Me.ConstElemLabel)
        Me.Name = "ConstElemUserControl"
        Me.Size = New System.Drawing.Size(590, 407)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ExpectedYLabel As System.Windows.Forms.Label
    Friend WithEvents ExpectedXLabel As System.Windows.Forms.Label
    Friend WithEvents ValueYLabel As System.Windows.Forms.Label
    Friend WithEvents ValueXLabel As System.Windows.Forms.Label
    Friend WithEvents ValueNameLabel As System.Windows.Forms.Label
    Friend WithEvents ExpectedNameLabel As System.Windows.Forms.Label
    Friend WithEvents YLabel As System.Windows.Forms.Label
    Friend WithEvents XLabel As System.Windows.Forms.Label
    Friend WithEvents ExpectedLabel As System.Windows.Forms.Label
    Friend WithEvents ValuesLabel As System.Windows.Forms.Label
    Friend WithEvents ConstElemLabel As System.Windows.Forms.Label
    Friend WithEvents ExpectedZLabel As System.Windows.Forms.Label
    Friend WithEvents ValueZLabel As System.Windows.Forms.Label
    Friend WithEvents ZLabel As System.Windows.Forms.Label
    Friend WithEvents OriginLabel As System.Windows.Forms.Label
    Friend WithEvents RotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents ExpectedZRotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents ValueZRotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents ZRotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents ExpectedYRotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents ExpectedXRotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents ValueYRotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents ValueXRotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents YRotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents XRotatingAngleLabel As System.Windows.Forms.Label
    Friend WithEvents ConstElemErrorLabel As System.Windows.Forms.Label

End Class
