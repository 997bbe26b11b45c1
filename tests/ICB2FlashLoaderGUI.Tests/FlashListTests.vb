''' <summary>Opening a flash list and flashing it from the Flash List View.</summary>
<Collection("Program")>
Public Class FlashListTests

    Private Const Hex As String = ":10000000112233445566778899AABBCCDDEEFF0011"
    Private mProgram As ProgramFixture

    Public Sub New(ByVal program As ProgramFixture)
        mProgram = program
    End Sub

    ''' <summary>Gives the list its file, as File > Open Flash List does after the dialog, and returns the view it shows, or Nothing.</summary>
    Private Function Open(ByVal list As FlashListData, ByVal fls As String) As FlashListView
        ' Views already open are noted so the one this load opens can be found with Except.
        Dim before() As FlashListView = mProgram.OnUI(Function() Application.OpenForms.OfType(Of FlashListView)().ToArray())
        ' Set on the window's thread, so any message box or view the load opens belongs to that
        ' thread.
        mProgram.OnUI(Sub() list.Filename = fls)
        ' Nothing when the load opened no view.
        Return mProgram.OnUI(Function() Application.OpenForms.OfType(Of FlashListView)().Except(before).FirstOrDefault())
    End Function

    ''' <summary>A list line for the board at the address, with a one-record hex file of its own.</summary>
    Private Function Entry(ByVal address As String) As String
        ' Each board gets its own file named by its address, so entries never repeat a file name;
        ' the full temp path is what the row shows.
        Return address & "," & ProgramFixture.TempFile(address & ".hex", Hex)
    End Function

    Private Function Rows(ByVal view As FlashListView) As String()
        Return mProgram.OnUI(Function() view.FlashListGridView.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join(" ", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))).ToArray())
    End Function

    <Fact>
    Public Sub OpeningAListShowsOneRowPerBoardLineNotYetFlashed()
        Dim list As FlashListData = mProgram.OnUI(Function() New FlashListData())
        ' The comment line, the blank line and the tab-separated trailing comment yield no row of
        ' their own, leaving the two board lines.
        Dim view As FlashListView = Open(list, ProgramFixture.TempFile("open.fls", "# boards", "127.0.0.21,a.hex", "", "127.0.0.22,b.hex" & vbTab & " # second"))

        Assert.Equal({"127.0.0.21 a.hex Not Yet Flashed", "127.0.0.22 b.hex Not Yet Flashed"}, Rows(view))
        mProgram.OnUI(AddressOf list.Delete)
    End Sub

    ''' <summary>
    ''' The second line repeats either the address or the file name of the first; the expected
    ''' caption also names the temp file.
    ''' </summary>
    <Theory>
    <InlineData("127.0.0.21,b.hex", "Duplicate IP")>
    <InlineData("127.0.0.22,a.hex", "Duplicate Filename")>
    Public Sub ARepeatedAddressOrFileNameStopsTheLoad(ByVal secondLine As String, ByVal caption As String)
        Dim list As FlashListData = mProgram.OnUI(Function() New FlashListData())
        Dim view As FlashListView = Nothing
        Dim fls As String = ProgramFixture.TempFile(caption & ".fls", "127.0.0.21,a.hex", secondLine)

        ' Open must run through BeginInvoke, since the message box blocks the window's thread
        ' until it is closed here.
        Assert.Equal(caption, mProgram.CloseMessageBoxOf(Sub() view = Open(list, fls)))
        Assert.Null(view)
        ' The failed load leaves the list with no file name.
        Assert.Equal("", list.Filename)
    End Sub

    <Fact>
    Public Sub ALineWithoutACommaOrAnAddressIsReportedAndTheThirdGivesUpOnTheFile()
        Dim list As FlashListData = mProgram.OnUI(Function() New FlashListData())
        Dim view As FlashListView = Nothing
        ' A line with no comma, one whose address does not parse, then a good line.
        Dim fls As String = ProgramFixture.TempFile("no-comma.fls", "127.0.0.21 a.hex", "127.0.0.x2,c.hex", "127.0.0.22,b.hex")
        Dim text As String = Nothing

        ' Started without waiting, since two boxes come in turn and each must be closed before
        ' Open can return.
        Dim started As IAsyncResult = mProgram.Main.BeginInvoke(New Action(Sub() view = Open(list, fls)))
        Assert.Equal("Parse Error", ProgramFixture.CloseMessageBox())
        Assert.Equal("Parse Error", ProgramFixture.CloseMessageBox(text))
        ' Returns only once Open has finished after the last box.
        mProgram.Main.EndInvoke(started)
        Assert.Equal("Unparsable entry: 127.0.0.x2,c.hex. Continuing to next line.", text)
        ' Only the good third line becomes a row.
        Assert.Equal({"127.0.0.22 b.hex Not Yet Flashed"}, Rows(view))
        mProgram.OnUI(AddressOf list.Delete)

        view = Nothing
        ' Three lines without a comma, then a good one that is never reached.
        fls = ProgramFixture.TempFile("three-no-comma.fls", "127.0.0.21 a.hex", "127.0.0.22 b.hex", "127.0.0.23 c.hex", "127.0.0.24,d.hex")
        started = mProgram.Main.BeginInvoke(New Action(Sub() view = Open(list, fls)))
        Assert.Equal("Parse Error", ProgramFixture.CloseMessageBox(text))
        Assert.Equal("Unparsable entry: 127.0.0.21 a.hex. Continuing to next line.", text)
        Assert.Equal("Parse Error", ProgramFixture.CloseMessageBox())
        ' The third failure brings "Can't Parse File" instead of a third "Parse Error".
        Assert.Equal("Can't Parse File", ProgramFixture.CloseMessageBox(text))
        mProgram.Main.EndInvoke(started)
        Assert.Equal("Giving up trying to parse: " & fls, text)
        Assert.Null(view)
        ' Nothing was kept from the abandoned file, not even the good fourth line.
        Assert.Empty(list.FlashList)
    End Sub

    <Fact>
    Public Sub StartFlashesTheBoardsOneAfterAnotherPastAFileThatFailsToLoad()
        Using second As New Board("127.0.0.24"), third As New Board("127.0.0.25")
            Dim list As FlashListData = mProgram.OnUI(Function() New FlashListData())
            Dim view As FlashListView = Open(list, ProgramFixture.TempFile("missing-file.fls", "127.0.0.23,/nonexistent/missing.hex", Entry("127.0.0.24"), Entry("127.0.0.25")))

            mProgram.OnUI(AddressOf view.StartButton.PerformClick)
            ' While the list flashes the same button reads Abort.
            Assert.Equal("Abort", mProgram.OnUI(Function() view.StartButton.Text))

            ' Three boards in turn take longer, so the wait is raised to 60 seconds.
            Assert.True(ProgramFixture.WaitFor(AddressOf list.FlashListComplete, 60))
            Assert.Equal({FlashListData.FlashItem.FileLoadFailed, FlashListData.FlashItem.FlashSuccess, FlashListData.FlashItem.FlashSuccess}, list.FlashList.Select(Function(i) i.Status))
            Assert.Contains(Hex, second.Lines)
            Assert.Contains(Hex, third.Lines)
            Assert.True(ProgramFixture.WaitFor(Function() mProgram.OnUI(Function() view.StartButton.Text) = "Done"))
            ' Each row's text after ".hex " is its status, for example "Flash Complete".
            Assert.Equal({"FLASH FAILED. Flash file load failure.", "Flash Complete", "Flash Complete"}, Rows(view).Select(Function(r) r.Substring(r.IndexOf(".hex ") + 5)))

            ' Once the button reads Done, clicking it closes the view, which is disposed by the
            ' time the synchronous call returns.
            mProgram.OnUI(AddressOf view.StartButton.PerformClick)
            Assert.True(view.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub AbortStopsBeforeTheNextBoard()
        Using first As New Board("127.0.0.26"), second As New Board("127.0.0.27")
            Dim list As FlashListData = mProgram.OnUI(Function() New FlashListData())
            Dim view As FlashListView = Open(list, ProgramFixture.TempFile("abort.fls", Entry("127.0.0.26"), Entry("127.0.0.27")))
            mProgram.OnUI(AddressOf view.StartButton.PerformClick)
            ' Abort is clicked only once the first board has begun, so it lands while a board is
            ' in progress.
            Assert.True(ProgramFixture.WaitFor(Function() first.Lines.Contains("begin flash")))

            mProgram.OnUI(AddressOf view.StartButton.PerformClick)

            Assert.True(ProgramFixture.WaitFor(AddressOf list.FlashListComplete))
            ' The board in progress still finishes, while the second is never started, as the next
            ' check shows on its side.
            Assert.Equal({FlashListData.FlashItem.FlashSuccess, FlashListData.FlashItem.NotYetFlashed}, list.FlashList.Select(Function(i) i.Status))
            Assert.DoesNotContain("begin flash", second.Lines)
            Assert.True(ProgramFixture.WaitFor(Function() mProgram.OnUI(Function() view.StartButton.Text) = "Done"))
            mProgram.OnUI(AddressOf list.Delete)
        End Using
    End Sub

    <Fact>
    Public Sub AfterAListIsDoneTheNextListOpenedFlashesItsBoard()
        Using board As New Board("127.0.0.29")
            ' Unlike the earlier tests this takes the shared instance.
            Dim first As FlashListData = mProgram.OnUI(Function() FlashListData.GetInstance())
            ' The only entry fails on its missing file, so the list reaches Done without any
            ' board.
            Dim view As FlashListView = Open(first, ProgramFixture.TempFile("first.fls", "127.0.0.28,/nonexistent/first.hex"))
            mProgram.OnUI(AddressOf view.StartButton.PerformClick)
            Assert.True(ProgramFixture.WaitFor(Function() mProgram.OnUI(Function() view.StartButton.Text) = "Done"))
            ' Closes the first list's view before the next list is opened on the shared instance.
            mProgram.OnUI(AddressOf view.StartButton.PerformClick)

            Dim second As FlashListData = mProgram.OnUI(Function() FlashListData.GetInstance())
            view = Open(second, ProgramFixture.TempFile("second.fls", Entry("127.0.0.29")))
            mProgram.OnUI(AddressOf view.StartButton.PerformClick)

            Assert.True(ProgramFixture.WaitFor(AddressOf second.FlashListComplete, 60))
            Assert.Equal(FlashListData.FlashItem.FlashSuccess, second.FlashList(0).Status)
            Assert.Contains(Hex, board.Lines)
            mProgram.OnUI(AddressOf second.Delete)
        End Using
    End Sub

    <Fact>
    Public Sub AListFlashedAfterASingleWriteDismissesOnlyItsOwnProgressWindow()
        Using singleBoard As New Board("127.0.0.30"), listed As New Board("127.0.0.31")
            ' A single write first; the test waits for its progress window to close on its own
            ' before the list starts.
            Dim progress As FlashProgress = mProgram.WriteFileToFlash("127.0.0.30", "single.hex", Hex)
            Assert.True(ProgramFixture.WaitFor(Function() progress.IsDisposed))
            Dim list As FlashListData = mProgram.OnUI(Function() FlashListData.GetInstance())
            Dim view As FlashListView = Open(list, ProgramFixture.TempFile("after-single.fls", Entry("127.0.0.31")))
            mProgram.OnUI(AddressOf view.StartButton.PerformClick)
            ' The window's thread is held busy, as by a slow screen, until DoFlash has moved past the
            ' board, so the list's progress window is still live when DismissProgressForm is raised.
            mProgram.Main.BeginInvoke(New Action(Sub() ProgramFixture.WaitFor(Function() list.FlashList(0).Status = FlashListData.FlashItem.FlashSuccess, 60)))

            ' Completion must come even though the window's thread is kept busy until the board
            ' has flashed.
            Assert.True(ProgramFixture.WaitFor(AddressOf list.FlashListComplete, 60))
            Assert.Equal(FlashListData.FlashItem.FlashSuccess, list.FlashList(0).Status)
            Assert.True(ProgramFixture.WaitFor(Function() mProgram.OnUI(Function() view.StartButton.Text) = "Done"))
            mProgram.OnUI(AddressOf view.StartButton.PerformClick)
        End Using
    End Sub

    <Fact>
    Public Sub AListOpenedFromTheMenuReplacesTheOneOpenBeforeEvenWhileItFlashes()
        Using first As New Board("127.0.0.32"), second As New Board("127.0.0.33")
            ' Reads the open list views on the window's thread each time it is called.
            Dim views As Func(Of FlashListView()) = Function() mProgram.OnUI(Function() Application.OpenForms.OfType(Of FlashListView)().ToArray())
            Dim fls As String = ProgramFixture.TempFile("menu.fls", Entry("127.0.0.32"), Entry("127.0.0.33"))
            ' Opens through the menu and its file dialog rather than by setting Filename.
            mProgram.OpenFlashList(fls)
            ' A list that fails to load leaves no view of the list before it.
            Assert.Equal("Duplicate IP", mProgram.OpenFlashList(ProgramFixture.TempFile("menu-duplicate.fls", "127.0.0.32,a.hex", "127.0.0.32,b.hex"), True))
            ' Opening the duplicate list left no view open, not even that of the list loaded just
            ' before.
            Assert.Empty(views())

            mProgram.OpenFlashList(fls)
            Dim list As FlashListData = FlashListData.GetInstance()
            ' views()(0) is found before the click is sent, so it is the view just opened.
            mProgram.OnUI(AddressOf views()(0).StartButton.PerformClick)
            Assert.True(ProgramFixture.WaitFor(Function() first.Lines.Contains("begin flash")))
            ' Opened while the first board of the running list is still flashing.
            mProgram.OpenFlashList(ProgramFixture.TempFile("menu-next.fls", Entry("127.0.0.34")))

            ' The running list stops after its board in progress; only the new list's view is open.
            Dim view As FlashListView = Assert.Single(views())
            ' Entry rewrites the same temp file and returns the same path, so the expected row is
            ' address, path and status.
            Assert.Equal({Entry("127.0.0.34").Replace(",", " ") & " Not Yet Flashed"}, Rows(view))
            Assert.True(ProgramFixture.WaitFor(AddressOf list.FlashListComplete, 60))
            ' The running list finished its first board but never started the second.
            Assert.Equal({FlashListData.FlashItem.FlashSuccess, FlashListData.FlashItem.NotYetFlashed}, list.FlashList.Select(Function(i) i.Status))
            Assert.DoesNotContain("begin flash", second.Lines)
            ' The shared instance now holds the newest list, which is the one deleted.
            mProgram.OnUI(AddressOf FlashListData.GetInstance().Delete)
        End Using
    End Sub

End Class
