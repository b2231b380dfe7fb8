<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CAD44MsgBox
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
        Me.MessagePanel = New System.Windows.Forms.Panel()
        Me.MessageLabel = New System.Windows.Forms.Label()
        Me.MessageLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.WaitLabel = New System.Windows.Forms.Label()
        Me.InputTextBox = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.MessagePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MessagePanel
        '
        Me.MessagePanel.AutoScroll = True
        Me.MessagePanel.Controls.Add(Me.MessageLabel)
        Me.MessagePanel.Controls.Add(Me.MessageLinkLabel)
        Me.MessagePanel.Location = New System.Drawing.Point(12, 12)
        Me.MessagePanel.Name = "MessagePanel"
        Me.MessagePanel.Size = New System.Drawing.Size(296, 40)
        Me.MessagePanel.TabIndex = 0
        '
        'MessageLabel
        '
        Me.MessageLabel.Location = New System.Drawing.Point(0, 0)
        Me.MessageLabel.Name = "MessageLabel"
        Me.MessageLabel.Size = New System.Drawing.Size(296, 40)
        Me.MessageLabel.TabIndex = 0
        Me.MessageLabel.Text = "Nachricht"
        '
        'MessageLinkLabel
        '
        Me.MessageLinkLabel.Location = New System.Drawing.Point(0, 0)
        Me.MessageLinkLabel.Name = "MessageLinkLabel"
        Me.MessageLinkLabel.Size = New System.Drawing.Size(296, 40)
        Me.MessageLinkLabel.TabIndex = 1
        Me.MessageLinkLabel.Text = "Nachricht"
        Me.MessageLinkLabel.Visible = False
        '
        'WaitLabel
        '
        Me.WaitLabel.Location = New System.Drawing.Point(12, 58)
        Me.WaitLabel.Name = "WaitLabel"
        Me.WaitLabel.Size = New System.Drawing.Size(296, 17)
        Me.WaitLabel.TabIndex = 1
        Me.WaitLabel.Visible = False
        '
        'InputTextBox
        '
        Me.InputTextBox.Location = New System.Drawing.Point(12, 81)
        Me.InputTextBox.Name = "InputTextBox"
        Me.InputTextBox.Size = New System.Drawing.Size(296, 20)
        Me.InputTextBox.TabIndex = 2
        Me.InputTextBox.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 112)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(90, 23)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(115, 112)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(90, 23)
        Me.Button2.TabIndex = 4
        Me.Button2.Text = "Abbrechen"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(218, 112)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(90, 23)
        Me.Button3.TabIndex = 5
        Me.Button3.Text = "Ignorieren"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'CAD44MsgBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(320, 147)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.InputTextBox)
        Me.Controls.Add(Me.WaitLabel)
        Me.Controls.Add(Me.MessagePanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CAD44MsgBox"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "CAD44MsgBox"
        Me.MessagePanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MessagePanel As Panel
    Friend WithEvents MessageLabel As Label
    Friend WithEvents MessageLinkLabel As LinkLabel
    Friend WithEvents WaitLabel As Label
    Public WithEvents InputTextBox As TextBox
    Public WithEvents Button1 As Button
    Public WithEvents Button2 As Button
    Public WithEvents Button3 As Button
End Class
