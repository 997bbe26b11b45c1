Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

<Collection("Program")>
Public Class MainWindowTests

    Private mProgram As ProgramFixture

    Public Sub New(ByVal program As ProgramFixture)
        mProgram = program
    End Sub

    <Fact>
    Public Sub StartOpensTheMainWindowWithTheInitialAddressAndFileButtonsDisabled()
        Assert.Equal("ICB2 Flash Loader 192.168.0.0 False False", mProgram.StartView)
    End Sub

    <Fact>
    Public Sub AboutShowsItsMessageBox()
        Assert.Equal("Help About", mProgram.CloseMessageBoxOf(AddressOf mProgram.Main.AboutToolStripMenuItem.PerformClick))
    End Sub

    <Fact>
    Public Sub ClosingTheWindowShutsDownTheLoaderAndItsListener()
        ' A second window, built and shown on the fixture's UI thread, so closing it leaves the
        ' fixture's window and message loop running.
        Dim window As MainGUIForm = mProgram.OnUI(Function() New MainGUIForm())
        mProgram.OnUI(AddressOf window.Show)
        Dim theLoader As Loader = Loader.GetInstance()
        Assert.True(theLoader.setICB2IPAddr(IPAddress.Parse("127.0.0.18")))
        Dim listener As New IPEndPoint(IPAddress.Parse("127.0.0.100"), 20118)
        Using boardSide As New UdpClient()
            ' A version reply: type byte 1, "A", zero byte.
            boardSide.Send({1, 65, 0}, 3, listener)
            Assert.True(ProgramFixture.WaitFor(Function() theLoader.GetVersion() = "A"))

            mProgram.OnUI(AddressOf window.Close)

            ' After the close a reply of "B" must not be taken up; the sleep gives it time to
            ' arrive if anything still listens.
            boardSide.Send({1, 66, 0}, 3, listener)
            Thread.Sleep(1500)
            Assert.Equal("A", theLoader.GetVersion())
        End Using
        ' Here the program would end. The tests go on with the same loader, so the closed window's
        ' handler is taken off it.
        Dim handlers As FieldInfo = GetType(Loader).GetField("GUIDataChangedEvent", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Rebuilds the event's backing field from every handler whose target is not the closed
        ' window, so later raises do not reach a disposed form.
        handlers.SetValue(theLoader, [Delegate].Combine(CType(handlers.GetValue(theLoader), [Delegate]).GetInvocationList().Where(Function(d) d.Target IsNot window).ToArray()))
    End Sub

End Class
