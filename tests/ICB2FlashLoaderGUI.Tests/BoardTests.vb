Imports System.Net

''' <summary>A board's address, its version, and writing one hex file to it.</summary>
<Collection("Program")>
Public Class BoardTests

    Private mProgram As ProgramFixture
    Private mLoader As Loader = Loader.GetInstance()

    Public Sub New(ByVal program As ProgramFixture)
        mProgram = program
    End Sub

    <Fact>
    Public Sub ANewAddressMakesTheLoaderReadTheBoardsVersion()
        Using New Board("127.0.0.11", "ICB2 v1.1")
            Assert.True(mLoader.setICB2IPAddr(IPAddress.Parse("127.0.0.11")))

            ' The version reply arrives asynchronously, so the label is polled for up to 20
            ' seconds rather than read once.
            Assert.True(ProgramFixture.WaitFor(Function() mProgram.OnUI(Function() mProgram.Main.VersionLabel.Text) = "ICB2 v1.1"))
            Assert.Equal("ICB2 v1.1", mLoader.GetVersion())
            Assert.True(mProgram.OnUI(Function() mProgram.Main.FilenameButton.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub SetFilenameTakesAnExistingFileAndRefusesAMissingOne()
        Dim hex As String = ProgramFixture.TempFile("select.hex", ":00000001FF")

        Assert.True(mLoader.SetFilename(hex))
        ' A missing file is refused and leaves the name set just before in place, as the next
        ' assertion checks.
        Assert.False(mLoader.SetFilename(hex & ".missing"))

        Assert.Equal(hex, mLoader.GetFilename())
        Assert.True(ProgramFixture.WaitFor(Function() mProgram.OnUI(Function() mProgram.Main.FilenameLabel.Text = hex AndAlso mProgram.Main.FlashButton.Enabled)))
    End Sub

    <Fact>
    Public Sub WriteFileToFlashSendsEveryLineAfterTheLastWasAcknowledgedThenReboots()
        ' The blank line is no record and is not sent.
        Dim lines() As String = {":10000000112233445566778899AABBCCDDEEFF0011", "", ":10001000FFEEDDCCBBAA99887766554433221100FF", ":00000001FF"}
        Using board As New Board("127.0.0.12")
            Dim progress As FlashProgress = mProgram.WriteFileToFlash("127.0.0.12", "write.hex", lines)

            Assert.True(ProgramFixture.WaitFor(Function() mLoader.GetState()(Loader.FLASH_COMPLETE)))
            Assert.True(ProgramFixture.WaitFor(Function() progress.IsDisposed))
            Assert.Equal("", mLoader.GetFilename())
            ' The board got every line in order, then was asked its version again after the reboot.
            Dim expected() As String = {"begin flash"}.Concat(lines.Where(Function(l) l <> "")).Concat({"version asked"}).ToArray()
            ' SkipWhile drops the board's start line, so what follows must be exactly begin flash,
            ' the three records, then the version query; on failure the message lists all the
            ' board printed.
            Assert.True(ProgramFixture.WaitFor(Function() board.Lines.SkipWhile(Function(l) l <> "begin flash").SequenceEqual(expected)), String.Join(" | ", board.Lines))
        End Using
    End Sub

    <Fact>
    Public Sub ARecordOfAnInvalidTypeAbortsTheFlash()
        Using board As New Board("127.0.0.13")
            ' In ":0200000A1234AA" characters 7 and 8 are "0A", which fails the board's "0[0-5]"
            ' check, so it answers 251, 2 instead of 251, 1.
            Dim progress As FlashProgress = mProgram.WriteFileToFlash("127.0.0.13", "write-0A.hex", ":10000000112233445566778899AABBCCDDEEFF0011", ":0200000A1234AA", ":00000001FF")

            Assert.True(ProgramFixture.WaitFor(Function() mProgram.OnUI(Function() progress.FlashMessageLabel.Text) = "Invalid hex record type. Flash aborted."))
            Assert.True(mLoader.GetState()(Loader.FLASH_FAILED))
            ' Gives the loader time to send anything further; the end record must not reach the
            ' board after the refusal.
            Thread.Sleep(500)
            Assert.DoesNotContain(":00000001FF", board.Lines)
        End Using
    End Sub

    <Fact>
    Public Sub DeserializeStringReadsToTheZeroByteAndLeavesTheIndexPastIt()
        ' Reading from index 1, "1.2" is bytes 1 to 3 and the zero at 4 moves the index to 5; then
        ' "x" at 5 and the zero at 6 leave it at 7.
        Dim bytes() As Byte = {1, 49, 46, 50, 0, 120, 0}
        Dim index As Integer = 1

        Assert.Equal("1.2", mLoader.DeserializeString(bytes, index))
        Assert.Equal(5, index)
        Assert.Equal("x", mLoader.DeserializeString(bytes, index))
        Assert.Equal(7, index)
    End Sub

End Class
