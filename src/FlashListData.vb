' Reads a comma-separated list of IP address and file name pairs into FlashList, then writes each
' file to its address on a worker thread through the shared Loader. The Filename setter parses the
' list and builds the view; StartFlash then runs DoFlash once. mKeepFlashing is shared between
' threads: StartFlash makes it nonzero, and AbortFlash or Delete set it to 0, which DoFlash checks
' before each item. Each item's Status moves from NotYetFlashed to a result code. StatusChanged is
' raised on every change, and on the worker thread.
Imports System.Threading

Public Class FlashListData
    Public FlashList As New List(Of FlashItem)

    Private mLoader As Loader
    Private mView As FlashListView
    Private mFilename As String
    ''' <summary>
    ''' One Thread object per instance, and a Thread can be started only once, so StartFlash must be
    ''' called at most once per FlashListData. Delete lets go of the instance, so the next
    ''' GetInstance makes a fresh one.
    ''' </summary>
    Private mFlashThread As Thread
    Private mKeepFlashing As Long 'Defines keep (1) or abort (0) flash
    Private mFlashInProgress As Boolean
    Private mFlashListComplete As Boolean
    Private Shared mInstance As FlashListData = Nothing
    Public Event StatusChanged()
    Public Event DismissProgressForm()


    Public Class FlashItem
        ''' <summary>
        ''' Status codes kept in FlashItem.Status. Each item starts at NotYetFlashed, and DoFlash
        ''' sets the others.
        ''' </summary>
        Public Const NotYetFlashed As Byte = 1
        Public Const FlashInProgress As Byte = 2
        Public Const IPChangeFailed As Byte = 3
        Public Const EraseFailed As Byte = 4
        Public Const FileLoadFailed As Byte = 5
        Public Const FlashSuccess As Byte = 6
        Private mIPAddr As String
        Private mFilename As String
        Private mStatus As Byte
        Public Sub New(ByVal ip As String, ByVal name As String)
            mIPAddr = ip
            mFilename = name
            mStatus = NotYetFlashed
        End Sub
        Public Property IPAddr() As String
            Get
                Return mIPAddr
            End Get
            Set(ByVal Value As String)
                mIPAddr = Value
            End Set
        End Property
        Public Property Filename() As String
            Get
                Return mFilename
            End Get
            Set(ByVal Value As String)
                mFilename = Value
            End Set
        End Property
        Public Property Status() As Byte
            Get
                Return mStatus
            End Get
            Set(ByVal Value As Byte)
                mStatus = Value
            End Set
        End Property
    End Class

    Public Sub New()
        mFilename = ""
        mLoader = Loader.GetInstance()
        mFlashInProgress = False
        mFlashListComplete = False
        ' The thread is created here but started only by StartFlash.
        mFlashThread = New Thread(AddressOf DoFlash)
    End Sub

    ''' <summary>
    ''' Returns the same shared instance until Delete clears mInstance.
    ''' </summary>
    Public Shared Function GetInstance() As FlashListData
        If (mInstance Is Nothing) Then
            mInstance = New FlashListData()
        End If
        Return mInstance
    End Function

    Public Sub Delete()
        ' A running DoFlash finishes its current item and stops before the next one.
        mKeepFlashing = 0
        mInstance = Nothing
        If (mView IsNot Nothing) Then
            mView.Delete()
        End If
    End Sub

    Public Sub StartFlash()
        Dim progress As FlashProgress = New FlashProgress()

        ' mKeepFlashing is 0 on a new instance, so this makes it 1, and DoFlash keeps going while
        ' it stays nonzero.
        Interlocked.Increment(mKeepFlashing)
        mFlashThread.Start()
    End Sub

    Public Function FlashListComplete() As Boolean
        Return mFlashListComplete
    End Function

    Public Sub AbortFlash()
        mKeepFlashing = 0
    End Sub

    Public Property Filename() As String
        Get
            Return mFilename
        End Get
        Set(ByVal Value As String)
            ' On a failed parse, mFilename becomes "" and no view is made.
            If (ParseFile(Value)) Then
                mFilename = Value
                mView = New FlashListView(Me)
            Else
                mFilename = ""
            End If
        End Set
    End Property

    Private Function ParseFile(ByVal listFile As String) As Boolean
        Dim str As String
        Dim i As Integer
        Dim errcount As Integer
        Dim items() As String
        Dim sr As System.IO.StreamReader

        ' The list is cleared first, so a failed parse never leaves entries from an earlier file.
        ' A missing file throws from the StreamReader constructor, and that exception is not
        ' caught here.
        FlashList.Clear()
        errcount = 0

        sr = New System.IO.StreamReader(listFile)

        While (sr.EndOfStream = False)
            str = sr.ReadLine()

            If (str = "") Then
                Continue While
            End If

            'Ignore anything after #
            If (str(0) = "#") Then
                Continue While
            End If

            'Parse comma-delimited file
            Try
                ' A line with no comma has no items(1), so it throws and counts as an error.
                ' Fields after the second are ignored.
                items = str.Split(","c)
                'The second item might have a # and a comment after it.
                i = items(1).IndexOf("#"c)
                'The first item must be an IP address, as DoFlash parses it.
                System.Net.IPAddress.Parse(items(0))
            Catch ex As Exception
                errcount += 1
                ' errcount totals all bad lines in the file, not consecutive ones. The third bad
                ' line clears the list and fails the whole load.
                If (errcount > 2) Then
                    MessageBox.Show("Giving up trying to parse: " & listFile, _
                                    "Can't Parse File", MessageBoxButtons.OK)
                    FlashList.Clear()
                    sr.Close()
                    ParseFile = False
                    Exit Function
                Else
                    MessageBox.Show("Unparsable entry: " & str & ". " & _
                                    "Continuing to next line.", "Parse Error", _
                                    MessageBoxButtons.OK)
                    Continue While
                End If
            End Try

            'Check for duplicate IP
            For Each item As FlashItem In FlashList
                ' This is a plain string comparison of the untrimmed first field.
                If (item.IPAddr.Equals(items(0))) Then
                    MessageBox.Show("Duplicate IP: " & items(0) & _
                                        ". Aborting flash list load.", _
                                        "Duplicate IP", MessageBoxButtons.OK)
                    sr.Close()
                    ParseFile = False
                    Exit Function
                End If
            Next

            ' Trailing comments are only trimmed when a # is present. For example, "app.bin  #
            ' main" gives i = 9, and Remove then RTrim leaves "app.bin". Without a #, items(1) is
            ' kept as written, with any spaces.
            If (i <> -1) Then
                items(1) = items(1).Remove(i)
                items(1) = items(1).Replace(Chr(9), " "c)
                items(1) = RTrim(items(1))
            End If

            'Check for duplicate filenames
            For Each item As FlashItem In FlashList
                ' This compares the trimmed name, so "app.bin  # x" and "app.bin" count as
                ' duplicates.
                If (item.Filename.Equals(items(1))) Then
                    MessageBox.Show("Duplicate Filename: " & items(1) & _
                                        ". Aborting flash list load.", _
                                        "Duplicate Filename", MessageBoxButtons.OK)
                    sr.Close()
                    ParseFile = False
                    Exit Function
                End If
            Next

            FlashList.Add(New FlashItem(items(0), items(1)))
        End While

        sr.Close()
        ParseFile = True
    End Function

    Private Sub DoFlash()
        Thread.CurrentThread.Name = "Flashing List: " & mFilename

        ' The abort flag is checked only between items. An item that has started runs until its
        ' write completes.
        For Each item As FlashItem In Me.FlashList
            If (Interlocked.Read(mKeepFlashing) = 0) Then
                mFlashListComplete = True
                RaiseEvent StatusChanged()
                Exit Sub
            End If

            item.Status = FlashItem.FlashInProgress
            RaiseEvent StatusChanged()
            ' A failed address change or file load marks only that item and moves on to the next.
            If (mLoader.setICB2IPAddr(System.Net.IPAddress.Parse(item.IPAddr)) = False) Then
                item.Status = FlashItem.IPChangeFailed
                RaiseEvent StatusChanged()

            ElseIf (mLoader.SetFilename(item.Filename) = False) Then
                item.Status = FlashItem.FileLoadFailed
                RaiseEvent StatusChanged()

            Else
                mLoader.WriteFlash()

                ' Polls every 10 ms until the Loader reports completion. This loop has no timeout.
                While (mLoader.GetState()(Loader.FLASH_COMPLETE) = False)
                    Thread.Sleep(10)
                End While
                ' This event is raised once per successful item, on this worker thread.
                RaiseEvent DismissProgressForm()

                ' The completion flag is cleared so the next item's poll waits for its own write.
                mLoader.ClearFlashComplete()
                item.Status = FlashItem.FlashSuccess
                RaiseEvent StatusChanged()
            End If
        Next
        ' This is reached when every item has been processed, whether or not each one succeeded.
        mFlashListComplete = True
        RaiseEvent StatusChanged()
    End Sub
End Class
