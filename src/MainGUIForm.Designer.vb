<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainGUIForm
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
        Me.IPLabel = New System.Windows.Forms.Label
        Me.VersionGroupBox = New System.Windows.Forms.GroupBox
        Me.VersionLabel = New System.Windows.Forms.Label
        Me.FilenameGroupBox = New System.Windows.Forms.GroupBox
        Me.FlashButton = New System.Windows.Forms.Button
        Me.FilenameLabel = New System.Windows.Forms.Label
        Me.FilenameButton = New System.Windows.Forms.Button
        Me.MainGUIMenuStrip = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenFlashListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IpAddressControl = New IPAddressControlLib.IPAddressControl
        Me.VersionGroupBox.SuspendLayout()
        Me.FilenameGroupBox.SuspendLayout()
        Me.MainGUIMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'IPLabel
        '
        Me.IPLabel.AutoSize = True
        Me.IPLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IPLabel.Location = New System.Drawing.Point(18, 40)
        Me.IPLabel.Name = "IPLabel"
        Me.IPLabel.Size = New System.Drawing.Size(80, 17)
        Me.IPLabel.TabIndex = 0
        Me.IPLabel.Text = "IP Address:"
        '
        'VersionGroupBox
        '
        Me.VersionGroupBox.Controls.Add(Me.VersionLabel)
        Me.VersionGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VersionGroupBox.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.VersionGroupBox.Location = New System.Drawing.Point(18, 103)
        Me.VersionGroupBox.Name = "VersionGroupBox"
        Me.VersionGroupBox.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.VersionGroupBox.Size = New System.Drawing.Size(555, 58)
        Me.VersionGroupBox.TabIndex = 10
        Me.VersionGroupBox.TabStop = False
        Me.VersionGroupBox.Text = "Firmware Version String:"
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VersionLabel.Location = New System.Drawing.Point(6, 25)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(0, 17)
        Me.VersionLabel.TabIndex = 8
        '
        'FilenameGroupBox
        '
        Me.FilenameGroupBox.Controls.Add(Me.FlashButton)
        Me.FilenameGroupBox.Controls.Add(Me.FilenameLabel)
        Me.FilenameGroupBox.Controls.Add(Me.FilenameButton)
        Me.FilenameGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FilenameGroupBox.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.FilenameGroupBox.Location = New System.Drawing.Point(18, 181)
        Me.FilenameGroupBox.Name = "FilenameGroupBox"
        Me.FilenameGroupBox.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.FilenameGroupBox.Size = New System.Drawing.Size(555, 100)
        Me.FilenameGroupBox.TabIndex = 11
        Me.FilenameGroupBox.TabStop = False
        Me.FilenameGroupBox.Text = "File to Flash:"
        '
        'FlashButton
        '
        Me.FlashButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FlashButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FlashButton.Location = New System.Drawing.Point(165, 61)
        Me.FlashButton.Name = "FlashButton"
        Me.FlashButton.Size = New System.Drawing.Size(145, 35)
        Me.FlashButton.TabIndex = 9
        Me.FlashButton.Text = "Write File to Flash"
        Me.FlashButton.UseVisualStyleBackColor = True
        '
        'FilenameLabel
        '
        Me.FilenameLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FilenameLabel.AutoSize = True
        Me.FilenameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FilenameLabel.Location = New System.Drawing.Point(6, 24)
        Me.FilenameLabel.Name = "FilenameLabel"
        Me.FilenameLabel.Size = New System.Drawing.Size(0, 17)
        Me.FilenameLabel.TabIndex = 8
        '
        'FilenameButton
        '
        Me.FilenameButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FilenameButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FilenameButton.Location = New System.Drawing.Point(4, 61)
        Me.FilenameButton.Name = "FilenameButton"
        Me.FilenameButton.Size = New System.Drawing.Size(145, 35)
        Me.FilenameButton.TabIndex = 7
        Me.FilenameButton.Text = "Select File"
        Me.FilenameButton.UseVisualStyleBackColor = True
        '
        'MainGUIMenuStrip
        '
        Me.MainGUIMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MainGUIMenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainGUIMenuStrip.Name = "MainGUIMenuStrip"
        Me.MainGUIMenuStrip.Size = New System.Drawing.Size(594, 24)
        Me.MainGUIMenuStrip.TabIndex = 13
        Me.MainGUIMenuStrip.Text = "MainGUIMenuStrip"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenFlashListToolStripMenuItem, Me.toolStripSeparator, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'OpenFlashListToolStripMenuItem
        '
        Me.OpenFlashListToolStripMenuItem.Name = "OpenFlashListToolStripMenuItem"
        Me.OpenFlashListToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.OpenFlashListToolStripMenuItem.Text = "Open Flash List"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(155, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'IpAddressControl
        '
        Me.IpAddressControl.BackColor = System.Drawing.SystemColors.Window
        Me.IpAddressControl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IpAddressControl.Location = New System.Drawing.Point(18, 60)
        Me.IpAddressControl.Margin = New System.Windows.Forms.Padding(4)
        Me.IpAddressControl.MinimumSize = New System.Drawing.Size(162, 26)
        Me.IpAddressControl.Name = "IpAddressControl"
        Me.IpAddressControl.ReadOnly = False
        Me.IpAddressControl.Size = New System.Drawing.Size(162, 26)
        Me.IpAddressControl.TabIndex = 15
        '
        'MainGUIForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(594, 306)
        Me.Controls.Add(Me.IpAddressControl)
        Me.Controls.Add(Me.FilenameGroupBox)
        Me.Controls.Add(Me.VersionGroupBox)
        Me.Controls.Add(Me.IPLabel)
        Me.Controls.Add(Me.MainGUIMenuStrip)
        Me.Location = New System.Drawing.Point(50, 50)
        Me.MainMenuStrip = Me.MainGUIMenuStrip
        Me.Name = "MainGUIForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "ICB2 Flash Loader"
        Me.VersionGroupBox.ResumeLayout(False)
        Me.VersionGroupBox.PerformLayout()
        Me.FilenameGroupBox.ResumeLayout(False)
        Me.FilenameGroupBox.PerformLayout()
        Me.MainGUIMenuStrip.ResumeLayout(False)
        Me.MainGUIMenuStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents IPLabel As System.Windows.Forms.Label
    Friend WithEvents VersionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents FilenameGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FilenameLabel As System.Windows.Forms.Label
    Friend WithEvents FilenameButton As System.Windows.Forms.Button
    Friend WithEvents FlashButton As System.Windows.Forms.Button
    Friend WithEvents MainGUIMenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFlashListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents IpAddressControl As IPAddressControlLib.IPAddressControl

End Class
