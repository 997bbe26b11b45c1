''' <summary>
''' Main window. It shows and edits the loader's settings and redraws whenever the loader signals a
''' change.
''' </summary>
Public Class MainGUIForm

    Private mLoader As Loader
    Private mFlashListData As FlashListData
    Private mState As BitArray

    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        mLoader = Loader.GetInstance()
        ' Both buttons stay disabled until the first data change runs UpdateFields. That sets them
        ' from the loader's filename and state.
        FlashButton.Enabled = False
        FilenameButton.Enabled = False

        ' Add event handler if GUI data changes
        AddHandler mLoader.GUIDataChanged, AddressOf OnDataChanged

        ' Initialize form fields first
        IpAddressControl.SetAddressBytes(mLoader.getICB2IPAddr.GetAddressBytes)

    End Sub

    ''' <summary>
    ''' The loader is always deleted on close. The flash list is deleted only if one was opened.
    ''' </summary>
    Private Sub MainGUIForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Make sure loader gets DELETEd in order to be shutdown
        mLoader.Delete()

        If (Not mFlashListData Is Nothing) Then
            mFlashListData.Delete()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Application.[Exit]()
    End Sub

    Private Sub FilenameButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilenameButton.Click

        Using open As OpenFileDialog = New OpenFileDialog()

            ' Set filter options.
            open.Filter = "flashable files (*.hex)|*.hex"

            If open.ShowDialog(Me) = DialogResult.Cancel Then
                Return
            End If

            mLoader.SetFilename(open.FileName)
        End Using

    End Sub

    Private Sub OpenFlashListToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFlashListToolStripMenuItem.Click
        ' Launch open file dialog to specify .fls list
        Using open As OpenFileDialog = New OpenFileDialog()

            ' Set filter options.
            open.Filter = "flash list files (*.fls)|*.fls"

            If open.ShowDialog(Me) = DialogResult.Cancel Then
                Return
            End If

            ' A new list replaces the one opened before: Delete closes its view and stops its run
            ' after the board being flashed, and GetInstance then makes a fresh list.
            If (Not mFlashListData Is Nothing) Then
                mFlashListData.Delete()
            End If

            ' The flash list object exists only after a .fls file is chosen, which is why closing
            ' checks it for Nothing.
            mFlashListData = FlashListData.GetInstance()

            ' Set Filename
            mFlashListData.Filename = open.FileName
        End Using
    End Sub

    Private Sub FlashButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FlashButton.Click
        Dim frmProgress As FlashProgress = New FlashProgress()

        mLoader.WriteFlash()
    End Sub

    Private Delegate Sub UpdateFieldsDelegate()

    ''' <summary>
    ''' Queued with BeginInvoke rather than Invoke, so the thread raising the event does not wait on
    ''' the UI.
    ''' </summary>
    Private Sub OnDataChanged()
        ' Need to marshal to the UI thread
        Me.BeginInvoke(New UpdateFieldsDelegate(AddressOf UpdateFields))
    End Sub

    Private Sub UpdateFields()
        ' This function is invoked from the UI thread
        VersionLabel.Text = mLoader.GetVersion()

        FilenameLabel.Text = mLoader.GetFilename()

        ' Update IP Address Field
        IpAddressControl.SetAddressBytes(mLoader.getICB2IPAddr.GetAddressBytes)

        ' Flashing is possible only once the loader reports a non-empty filename.
        If (Not String.IsNullOrEmpty(FilenameLabel.Text)) Then
            FlashButton.Enabled = True
        Else
            FlashButton.Enabled = False
        End If

        mState = mLoader.GetState()

        ' Disable the file button while the loader state bit FLASH_IN_PROGRESS is set
        If mState.Item(Loader.FLASH_IN_PROGRESS) Then
            FilenameButton.Enabled = False
        Else
            FilenameButton.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Any special key ends by reloading the address from the loader. Escape thereby discards the
    ''' user's edits, and Enter shows the address the loader actually holds.
    ''' </summary>
    Private Sub IpAddressControl_SpecialKeyEvent(ByVal sender As Object, ByVal e As IPAddressControlLib.SpecialKeyEventArgs) Handles IpAddressControl.SpecialKeyEvent

        Select Case e.KeyCode
            Case Keys.Escape
                ' Ignore any change
            Case Keys.Enter

                ' Set the new address 
                mLoader.setICB2IPAddr(New System.Net.IPAddress(IpAddressControl.GetAddressBytes()))

        End Select

        ' Reload the ICB2 address from the loader
        IpAddressControl.SetAddressBytes(mLoader.getICB2IPAddr.GetAddressBytes)

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        MessageBox.Show("Gardavo ICB2 Flash Loader UI Version 0.1", "Help About", MessageBoxButtons.OK)
    End Sub

End Class
