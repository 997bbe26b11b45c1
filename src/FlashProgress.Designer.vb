<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FlashProgress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FlashProgressBar = New System.Windows.Forms.ProgressBar()
        Me.FlashProgressLabel = New System.Windows.Forms.Label()
        Me.FlashMessageLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'FlashProgressBar
        '
        Me.FlashProgressBar.Location = New System.Drawing.Point(12, 50)
        Me.FlashProgressBar.Name = "FlashProgressBar"
        Me.FlashProgressBar.Size = New System.Drawing.Size(502, 35)
        Me.FlashProgressBar.TabIndex = 0
        '
        'FlashProgressLabel
        '
        Me.FlashProgressLabel.AutoSize = True
        Me.FlashProgressLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FlashProgressLabel.Location = New System.Drawing.Point(190, 18)
        Me.FlashProgressLabel.Name = "FlashProgressLabel"
        Me.FlashProgressLabel.Size = New System.Drawing.Size(115, 20)
        Me.FlashProgressLabel.TabIndex = 1
        Me.FlashProgressLabel.Text = "Flash Progress"
        Me.FlashProgressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FlashMessageLabel
        '
        Me.FlashMessageLabel.AutoSize = True
        Me.FlashMessageLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FlashMessageLabel.Location = New System.Drawing.Point(12, 106)
        Me.FlashMessageLabel.Name = "FlashMessageLabel"
        Me.FlashMessageLabel.Size = New System.Drawing.Size(0, 20)
        Me.FlashMessageLabel.TabIndex = 4
        '
        'FlashProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(526, 161)
        Me.Controls.Add(Me.FlashMessageLabel)
        Me.Controls.Add(Me.FlashProgressLabel)
        Me.Controls.Add(Me.FlashProgressBar)
        Me.Name = "FlashProgress"
        Me.Text = "FlashProgress"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FlashProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents FlashProgressLabel As System.Windows.Forms.Label
    Friend WithEvents FlashMessageLabel As System.Windows.Forms.Label
End Class
