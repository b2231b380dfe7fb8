<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DownloadScreen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DownloadScreen))
        Me.DownloadButton = New System.Windows.Forms.Button()
        Me.CancelDownloadButton = New System.Windows.Forms.Button()
        Me.DownloadGroupBox = New System.Windows.Forms.GroupBox()
        Me.Download1RadioButton = New System.Windows.Forms.RadioButton()
        Me.Download6RadioButton = New System.Windows.Forms.RadioButton()
        Me.Download5RadioButton = New System.Windows.Forms.RadioButton()
        Me.Download4RadioButton = New System.Windows.Forms.RadioButton()
        Me.Download3RadioButton = New System.Windows.Forms.RadioButton()
        Me.Download2RadioButton = New System.Windows.Forms.RadioButton()
        Me.Download7RadioButton = New System.Windows.Forms.RadioButton()
        Me.Download8RadioButton = New System.Windows.Forms.RadioButton()
        Me.Download0RadioButton = New System.Windows.Forms.RadioButton()
        Me.DownloadGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'DownloadButton
        '
        Me.DownloadButton.Location = New System.Drawing.Point(198, 326)
        Me.DownloadButton.Name = "DownloadButton"
        Me.DownloadButton.Size = New System.Drawing.Size(83, 23)
        Me.DownloadButton.TabIndex = 8
        Me.DownloadButton.Text = "Herunterladen,"
        Me.DownloadButton.UseVisualStyleBackColor = True
        '
        'CancelDownloadButton
        '
        Me.CancelDownloadButton.Location = New System.Drawing.Point(12, 326)
        Me.CancelDownloadButton.Name = "CancelDownloadButton"
        Me.CancelDownloadButton.Size = New System.Drawing.Size(83, 23)
        Me.CancelDownloadButton.TabIndex = 9
        Me.CancelDownloadButton.Text = "Abbrechen"
        Me.CancelDownloadButton.UseVisualStyleBackColor = True
        '
        'DownloadGroupBox
        '
        Me.DownloadGroupBox.Controls.Add(Me.Download7RadioButton)
        Me.DownloadGroupBox.Controls.Add(Me.Download8RadioButton)
        Me.DownloadGroupBox.Controls.Add(Me.Download0RadioButton)
        Me.DownloadGroupBox.Controls.Add(Me.Download2RadioButton)
        Me.DownloadGroupBox.Controls.Add(Me.Download3RadioButton)
        Me.DownloadGroupBox.Controls.Add(Me.Download4RadioButton)
        Me.DownloadGroupBox.Controls.Add(Me.Download5RadioButton)
        Me.DownloadGroupBox.Controls.Add(Me.Download6RadioButton)
        Me.DownloadGroupBox.Controls.Add(Me.Download1RadioButton)
        Me.DownloadGroupBox.Location = New System.Drawing.Point(12, 13)
        Me.DownloadGroupBox.Name = "DownloadGroupBox"
        Me.DownloadGroupBox.Size = New System.Drawing.Size(269, 307)
        Me.DownloadGroupBox.TabIndex = 10
        Me.DownloadGroupBox.TabStop = False
        Me.DownloadGroupBox.Text = "Dateien"
        '
        'Download1RadioButton
        '
        Me.Download1RadioButton.AutoSize = True
        Me.Download1RadioButton.Location = New System.Drawing.Point(15, 60)
        Me.Download1RadioButton.Name = "Download1RadioButton"
        Me.Download1RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.Download1RadioButton.TabIndex = 0
        Me.Download1RadioButton.TabStop = True
        Me.Download1RadioButton.Text = "Datei001"
        Me.Download1RadioButton.UseVisualStyleBackColor = True
        '
        'Download6RadioButton
        '
        Me.Download6RadioButton.AutoSize = True
        Me.Download6RadioButton.Location = New System.Drawing.Point(14, 210)
        Me.Download6RadioButton.Name = "Download6RadioButton"
        Me.Download6RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.Download6RadioButton.TabIndex = 1
        Me.Download6RadioButton.TabStop = True
        Me.Download6RadioButton.Text = "Datei006"
        Me.Download6RadioButton.UseVisualStyleBackColor = True
        '
        'Download5RadioButton
        '
        Me.Download5RadioButton.AutoSize = True
        Me.Download5RadioButton.Location = New System.Drawing.Point(15, 180)
        Me.Download5RadioButton.Name = "Download5RadioButton"
        Me.Download5RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.Download5RadioButton.TabIndex = 2
        Me.Download5RadioButton.TabStop = True
        Me.Download5RadioButton.Text = "Datei005"
        Me.Download5RadioButton.UseVisualStyleBackColor = True
        '
        'Download4RadioButton
        '
        Me.Download4RadioButton.AutoSize = True
        Me.Download4RadioButton.Location = New System.Drawing.Point(15, 150)
        Me.Download4RadioButton.Name = "Download4RadioButton"
        Me.Download4RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.Download4RadioButton.TabIndex = 3
        Me.Download4RadioButton.TabStop = True
        Me.Download4RadioButton.Text = "Datei004"
        Me.Download4RadioButton.UseVisualStyleBackColor = True
        '
        'Download3RadioButton
        '
        Me.Download3RadioButton.AutoSize = True
        Me.Download3RadioButton.Location = New System.Drawing.Point(15, 120)
        Me.Download3RadioButton.Name = "Download3RadioButton"
        Me.Download3RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.Download3RadioButton.TabIndex = 4
        Me.Download3RadioButton.TabStop = True
        Me.Download3RadioButton.Text = "Datei003"
        Me.Download3RadioButton.UseVisualStyleBackColor = True
        '
        'Download2RadioButton
        '
        Me.Download2RadioButton.AutoSize = True
        Me.Download2RadioButton.Location = New System.Drawing.Point(15, 90)
        Me.Download2RadioButton.Name = "Download2RadioButton"
        Me.Download2RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.Download2RadioButton.TabIndex = 5
        Me.Download2RadioButton.TabStop = True
        Me.Download2RadioButton.Text = "Datei002"
        Me.Download2RadioButton.UseVisualStyleBackColor = True
        '
        'Download7RadioButton
        '
        Me.Download7RadioButton.AutoSize = True
        Me.Download7RadioButton.Location = New System.Drawing.Point(15, 240)
        Me.Download7RadioButton.Name = "Download7RadioButton"
        Me.Download7RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.Download7RadioButton.TabIndex = 8
        Me.Download7RadioButton.TabStop = True
        Me.Download7RadioButton.Text = "Datei007"
        Me.Download7RadioButton.UseVisualStyleBackColor = True
        '
        'Download8RadioButton
        '
        Me.Download8RadioButton.AutoSize = True
        Me.Download8RadioButton.Location = New System.Drawing.Point(15, 270)
        Me.Download8RadioButton.Name = "Download8RadioButton"
        Me.Download8RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.Download8RadioButton.TabIndex = 7
        Me.Download8RadioButton.TabStop = True
        Me.Download8RadioButton.Text = "Datei008"
        Me.Download8RadioButton.UseVisualStyleBackColor = True
        '
        'Download0RadioButton
        '
        Me.Download0RadioButton.AutoSize = True
        Me.Download0RadioButton.Location = New System.Drawing.Point(17, 30)
        Me.Download0RadioButton.Name = "Download0RadioButton"
        Me.Download0RadioButton.Size = New System.Drawing.Size(68, 17)
        Me.Download0RadioButton.TabIndex = 6
        Me.Download0RadioButton.TabStop = True
        Me.Download0RadioButton.Text = "Datei000"
        Me.Download0RadioButton.UseVisualStyleBackColor = True
        '
        'DownloadScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(293, 362)
        Me.Controls.Add(Me.DownloadGroupBox)
        Me.Controls.Add(Me.CancelDownloadButton)
        Me.Controls.Add(Me.DownloadButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DownloadScreen"
        Me.Text = "Downloads"
        Me.DownloadGroupBox.ResumeLayout(False)
        Me.DownloadGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DownloadButton As Button
    Friend WithEvents CancelDownloadButton As Button
    Friend WithEvents DownloadGroupBox As GroupBox
    Friend WithEvents Download7RadioButton As RadioButton
    Friend WithEvents Download8RadioButton As RadioButton
    Friend WithEvents Download0RadioButton As RadioButton
    Friend WithEvents Download2RadioButton As RadioButton
    Friend WithEvents Download3RadioButton As RadioButton
    Friend WithEvents Download4RadioButton As RadioButton
    Friend WithEvents Download5RadioButton As RadioButton
    Friend WithEvents Download6RadioButton As RadioButton
    Friend WithEvents Download1RadioButton As RadioButton
End Class
