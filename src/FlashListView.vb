''' <summary>
''' Shows one grid row per flash item (IP address, file and status) and drives a flash run from a
''' single button whose caption follows the run. The data object can raise status changes on any
''' thread, so they are posted to the UI thread, where every row's status cell is rewritten from
''' that item's status code. The button goes from Start to Abort, then to a disabled Aborting, and
''' once the list reports complete it becomes an enabled Done that removes the list. Delete unhooks
''' the status handler before the form is disposed.
''' </summary>
Public Class FlashListView

    Private mFlashListData As FlashListData
    Private flashing As Boolean

    Private Class Message
        Public Text As String
        Public Color As Color
    End Class

    Private Delegate Sub UpdateStatusDelegate()
    Private mFlashProgress As FlashProgress
    Private Const IPColumn As Integer = 0
    Private Const FilenameColumn As Integer = 1
    Private Const StatusColumn As Integer = 2

    Public Sub New(ByVal fl As FlashListData)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mFlashListData = fl

        AddHandler mFlashListData.StatusChanged, AddressOf OnUpdateStatus
        Dim fli As FlashListData.FlashItem
        For Each fli In mFlashListData.FlashList
            ' Rows are added in list order, so row i matches FlashList item i, and UpdateStatus
            ' relies on this through IndexOf.
            FlashListGridView.Rows.Add(fli.IPAddr, fli.Filename, "")
        Next
        ' Fills the status column before the form is shown.
        UpdateStatus()

        flashing = False

        Me.Location = New Point(MainGUIForm.Location.X + _
                           MainGUIForm.Size.Width + 5, MainGUIForm.Location.Y)
        Me.Show()

    End Sub

    Public Sub Delete()
        ' Unhooking first stops later status events from posting to a disposed form.
        RemoveHandler mFlashListData.StatusChanged, AddressOf OnUpdateStatus
        Dispose()
    End Sub

    Private Sub FlashListView_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        mFlashListData.Delete()
    End Sub

    Private Sub OnUpdateStatus()
        ' The event can arrive off the UI thread, so the grid update is queued to the form's
        ' thread without waiting for it.
        BeginInvoke(New UpdateStatusDelegate(AddressOf UpdateStatus))
    End Sub

    Private Sub UpdateStatus()

        Dim fli As FlashListData.FlashItem
        For Each fli In mFlashListData.FlashList
            FlashListGridView.Rows(mFlashListData.FlashList.IndexOf(fli)).Cells(StatusColumn).Style.ForeColor = getStatusMessage(fli.Status).Color
            FlashListGridView.Rows(mFlashListData.FlashList.IndexOf(fli)).Cells(StatusColumn).Value = getStatusMessage(fli.Status).Text
        Next

        ' On completion the button is enabled again after Aborting disabled it, so the next click
        ' reaches the Done branch.
        If (mFlashListData.FlashListComplete()) Then
            flashing = False
            StartButton.Text = "Done"
            StartButton.Enabled = True
        End If

    End Sub

    Private Sub StartButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartButton.Click

        ' Both flags pick the branch. With flashing True and an incomplete list, a click aborts.
        ' With flashing False and a complete list, it deletes. With flashing True and a complete
        ' list, it does nothing.
        If (flashing = False And mFlashListData.FlashListComplete() = False) Then
            flashing = True
            StartButton.Text = "Abort"
            mFlashListData.StartFlash()

        ElseIf (flashing = True And mFlashListData.FlashListComplete() = False) Then
            flashing = False
            StartButton.Text = "Aborting"
            StartButton.Enabled = False
            mFlashListData.AbortFlash()
        ElseIf (flashing = False And mFlashListData.FlashListComplete() = True) Then
            mFlashListData.Delete()
        End If

    End Sub

    ''' <summary>
    ''' The six FlashItem codes are known. Any other value shows "Unknown Status" in black.
    ''' </summary>
    Private Function getStatusMessage(ByVal status As Byte) As Message

        Dim msg As New Message

        Select Case status

            Case FlashListData.FlashItem.NotYetFlashed
                msg.Text = "Not Yet Flashed"
                msg.Color = Color.Black

            Case FlashListData.FlashItem.FlashInProgress
                msg.Text = "Flash In Progress"
                msg.Color = Color.Blue

            Case FlashListData.FlashItem.IPChangeFailed
                msg.Text = "FLASH FAILED. IP Change failure."
                msg.Color = Color.Red

            Case FlashListData.FlashItem.EraseFailed
                msg.Text = "FLASH FAILED. Code erase failure."
                msg.Color = Color.Red

            Case FlashListData.FlashItem.FileLoadFailed
                msg.Text = "FLASH FAILED. Flash file load failure."
                msg.Color = Color.Red

            Case FlashListData.FlashItem.FlashSuccess
                msg.Text = "Flash Complete"
                msg.Color = Color.Green
                ' Each success rechecks the whole list, so when the last item finishes the caption
                ' also becomes Done.
                If (mFlashListData.FlashListComplete()) Then
                    flashing = False
                    StartButton.Text = "Done"
                End If

            Case Else
                msg.Text = "Unknown Status"
                msg.Color = Color.Black

        End Select

        Return msg

    End Function

End Class
