<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MatchingConstElemsDialog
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
        Me.ConstElemsTabControl = New System.Windows.Forms.TabControl()
        Me.ExitButton = New System.Windows.Forms.Button()
        Me.CancelCheckButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ConstElemsTabControl
        '
        Me.ConstElemsTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConstElemsTabControl.Location = New System.Drawing.Point(12, 12)
        Me.ConstElemsTabControl.Name = "ConstElemsTabControl"
        Me.ConstElemsTabControl.SelectedIndex = 0
        Me.ConstElemsTabControl.Size = New System.Drawing.Size(606, 441)
        Me.ConstElemsTabControl.TabIndex = 0
        '
        'ExitButton
        '
        Me.ExitButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExitButton.Location = New System.Drawing.Point(498, 465)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(120, 23)
        Me.ExitButton.TabIndex = 1
        Me.ExitButton.Text = "Weiter"
        Me.ExitButton.UseVisualStyleBackColor = True
        '
        'CancelCheckButton
        '
        Me.CancelCheckButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelCheckButton.Location = New System.Drawing.Point(370, 465)
        Me.CancelCheckButton.Name = "CancelCheckButton"
        Me.CancelCheckButton.Size = New System.Drawing.Size(120, 23)
        Me.CancelCheckButton.TabIndex = 2
        Me.CancelCheckButton.Text = "Durchlauf beenden"
        Me.CancelCheckButton.UseVisualStyleBackColor = True
        '
        'MatchingConstElemsDialog
        '
        Me.AcceptButton = Me.ExitButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(630, 500)
        Me.Controls.Add(Me.CancelCheckButton)
        Me.Controls.Add(Me.ExitButton)
        Me.Controls.Add(Me.ConstElemsTabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MatchingConstElemsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Konstruktionselemente"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ConstElemsTabControl As Windows.Forms.TabControl
    Friend WithEvents ExitButton As Windows.Forms.Button
    Friend WithEvents CancelCheckButton As Windows.Forms.Button
End Class
