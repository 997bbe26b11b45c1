<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FlashListView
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
        Me.FlashListGridView = New System.Windows.Forms.DataGridView()
        Me.IPAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FileToFlash = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Status = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StartButton = New System.Windows.Forms.Button()
        CType(Me.FlashListGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FlashListGridView
        '
        Me.FlashListGridView.AllowUserToAddRows = False
        Me.FlashListGridView.AllowUserToDeleteRows = False
        Me.FlashListGridView.AllowUserToOrderColumns = True
        Me.FlashListGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlashListGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.FlashListGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IPAddress, Me.FileToFlash, Me.Status})
        Me.FlashListGridView.Location = New System.Drawing.Point(0, 18)
        Me.FlashListGridView.MultiSelect = False
        Me.FlashListGridView.Name = "FlashListGridView"
        Me.FlashListGridView.ReadOnly = True
        Me.FlashListGridView.RowHeadersVisible = False
        Me.FlashListGridView.Size = New System.Drawing.Size(741, 200)
        Me.FlashListGridView.TabIndex = 0
        '
        'IPAddress
        '
        Me.IPAddress.HeaderText = "IP Address"
        Me.IPAddress.Name = "IPAddress"
        Me.IPAddress.ReadOnly = True
        Me.IPAddress.Width = 90
        '
        'FileToFlash
        '
        Me.FileToFlash.HeaderText = "File To Flash"
        Me.FileToFlash.Name = "FileToFlash"
        Me.FileToFlash.ReadOnly = True
        Me.FileToFlash.Width = 320
        '
        'Status
        '
        Me.Status.HeaderText = "Status"
        Me.Status.Name = "Status"
        Me.Status.ReadOnly = True
        Me.Status.Width = 300
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.StartButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StartButton.Location = New System.Drawing.Point(12, 224)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(100, 37)
        Me.StartButton.TabIndex = 1
        Me.StartButton.Text = "Start"
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'FlashListView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(742, 266)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.FlashListGridView)
        Me.Name = "FlashListView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Flash List View"
        CType(Me.FlashListGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlashListGridView As System.Windows.Forms.DataGridView
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents IPAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FileToFlash As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Status As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
