''' <summary>
''' Progress window for the current flash. The live instance is kept in mInstance until Done clears
''' it.
''' </summary>
Public Class FlashProgress

    Private mNumRecords As Integer = 0
    Private mRecordsFlashed As Integer = 0
    Private mLoader As Loader = Nothing
    Private mFlashListData As FlashListData = Nothing
    Private mState As System.Collections.BitArray

    Private Shared mInstance As FlashProgress = Nothing

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        mLoader = Loader.GetInstance()
        AddHandler mLoader.FlashProgressChanged, AddressOf OnUpdateProgress
        AddHandler mLoader.ShowProgressForm, AddressOf OnShowForm

        mFlashListData = FlashListData.GetInstance()
        AddHandler mFlashListData.DismissProgressForm, AddressOf OnDismissForm

        FlashMessageLabel.Text = mLoader.GetFlashStateMessage()
        FlashProgressBar.Minimum = 0
        ' Creating the handle now lets loader events call BeginInvoke while the form is still
        ' hidden.
        Me.CreateHandle()
        mInstance = Me

    End Sub

    Private Delegate Sub UpdateProgressDelegate()

    Private Delegate Sub ShowFormDelegate()

    Private Sub UpdateProgress()

        FlashMessageLabel.Text = mLoader.GetFlashStateMessage()
        mState = mLoader.GetState()
        ' FLASH_COMPLETE means the flash has finished, so the form unhooks and disposes itself. The
        ' bit stays set for FlashListData.DoFlash, which waits on it and clears it. Records are read
        ' only while FLASH_IN_PROGRESS is set.
        If (mState(Loader.FLASH_COMPLETE)) Then

            Done()

        Else
            'update the progress bar

            FlashProgressBar.Maximum = mLoader.getNumRecords()

            If (mState(Loader.FLASH_IN_PROGRESS)) Then
                mRecordsFlashed = mLoader.getNumRecordsFlashed()
                ' Value outside Minimum..Maximum throws, so the count is clamped. With 200
                ' records, a reported 205 shows as 200.
                If (mRecordsFlashed > FlashProgressBar.Maximum) Then
                    mRecordsFlashed = FlashProgressBar.Maximum
                End If
                If (mRecordsFlashed < FlashProgressBar.Minimum) Then
                    mRecordsFlashed = FlashProgressBar.Minimum
                End If
                FlashProgressBar.Value = mRecordsFlashed
            End If

        End If

    End Sub

    Private Sub Done()

        RemoveHandler mLoader.FlashProgressChanged, AddressOf OnUpdateProgress
        RemoveHandler mLoader.ShowProgressForm, AddressOf OnShowForm
        RemoveHandler mFlashListData.DismissProgressForm, AddressOf OnDismissForm
        mInstance = Nothing

        Me.Dispose()

    End Sub

    Private Sub OnUpdateProgress()

        BeginInvoke(New UpdateProgressDelegate(AddressOf UpdateProgress))

    End Sub

    Private Sub OnShowForm()
        BeginInvoke(New ShowFormDelegate(AddressOf ShowForm))
    End Sub

    Private Sub ShowForm()
        Me.Location = New Point(MainGUIForm.Location.X, MainGUIForm.Location.Y + MainGUIForm.Size.Height + 5)
        Me.Show()
    End Sub

    Private Delegate Sub DismissFormDelegate()

    Private Sub OnDismissForm()
        ' Done takes this handler off, so a disposed form never posts here.
        If (Not (mInstance Is Nothing)) Then
            BeginInvoke(New DismissFormDelegate(AddressOf DismissForm))
        End If
    End Sub

    Private Sub DismissForm()
        Me.Hide()
    End Sub

End Class
