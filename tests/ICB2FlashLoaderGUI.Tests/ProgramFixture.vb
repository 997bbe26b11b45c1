Imports System.Diagnostics
Imports System.Net

''' <summary>
''' The program as the tests join it: its main window opened as My.Application opens it (the
''' default MainGUIForm) and run by a message loop on a thread of its own. Loader, Listener and
''' FlashListData are singletons, so every test class shares this one and the tests run one at a time.
''' </summary>
Public Class ProgramFixture
    Implements IDisposable

    Private mMain As MainGUIForm
    ''' <summary>What the window showed when it opened: title, IP field, Select File and Write File enabled.</summary>
    Public StartView As String

    Public Sub New()
        Dim shown As New ManualResetEvent(False)
        Dim ui As New Thread(Sub()
                                 mMain = Global.ICB2_Flash_Loader_GUI.My.MyProject.Forms.MainGUIForm
                                 AddHandler mMain.Shown, Sub()
                                                             StartView = String.Join(" ", mMain.Text, mMain.Controls.Find("IpAddressControl", True)(0).Text,
                                                                                     mMain.FilenameButton.Enabled, mMain.FlashButton.Enabled)
                                                             shown.Set()
                                                         End Sub
                                 Application.Run(mMain)
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        shown.WaitOne()
    End Sub

    Public ReadOnly Property Main() As MainGUIForm
        Get
            Return mMain
        End Get
    End Property

    ''' <summary>Runs the action on the window's thread, as a click or key press would.</summary>
    Public Sub OnUI(ByVal action As Action)
        mMain.Invoke(action)
    End Sub

    Public Function OnUI(Of T)(ByVal getter As Func(Of T)) As T
        Return CType(mMain.Invoke(getter), T)
    End Function

    ''' <summary>Starts the action on the window's thread, then closes the message box it shows.</summary>
    Public Function CloseMessageBoxOf(ByVal action As Action) As String
        Dim started As IAsyncResult = mMain.BeginInvoke(action)
        Dim caption As String = CloseMessageBox()
        mMain.EndInvoke(started)
        Return caption
    End Function

    ''' <summary>Waits for a message box on any thread, closes it and returns its caption, and its message in text.</summary>
    Public Shared Function CloseMessageBox(Optional ByRef text As String = Nothing) As String
        Dim box As Form = Nothing
        WaitFor(Function()
                    box = Application.OpenForms.Cast(Of Form)().ToArray().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                    Return box IsNot Nothing
                End Function)
        Dim caption As String = box.Text
        text = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
        box.Invoke(New Action(AddressOf box.Close))
        Return caption
    End Function

    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20) As Boolean
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            If DateTime.Now > deadline Then Return False
            Thread.Sleep(20)
        End While
        Return True
    End Function

    Public Shared Function TempFile(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), name)
        File.WriteAllLines(path, lines)
        Return path
    End Function

    ''' <summary>Sets the board's address and the file, clicks Write File to Flash and returns the progress window that opens.</summary>
    Public Function WriteFileToFlash(ByVal address As String, ByVal name As String, ByVal ParamArray lines() As String) As FlashProgress
        Assert.True(Loader.GetInstance().setICB2IPAddr(IPAddress.Parse(address)))
        Assert.True(Loader.GetInstance().SetFilename(TempFile(name, lines)))
        Assert.True(WaitFor(Function() OnUI(Function() Main.FlashButton.Enabled)))
        Dim before() As FlashProgress = OnUI(Function() Application.OpenForms.OfType(Of FlashProgress)().ToArray())
        OnUI(AddressOf Main.FlashButton.PerformClick)
        Dim progress As FlashProgress = Nothing
        Assert.True(WaitFor(Function()
                                progress = OnUI(Function() Application.OpenForms.OfType(Of FlashProgress)().Except(before).FirstOrDefault())
                                Return progress IsNot Nothing
                            End Function))
        Return progress
    End Function

    ''' <summary>Clicks File > Open Flash List, picks the file in the dialog that opens and returns the caption of the message box that follows, if one is awaited.</summary>
    Public Function OpenFlashList(ByVal fls As String, Optional ByVal awaitBox As Boolean = False) As String
        Dim started As IAsyncResult = mMain.BeginInvoke(New Action(AddressOf mMain.OpenFlashListToolStripMenuItem.PerformClick))
        Dim dialog As Form = Nothing
        Assert.True(WaitFor(Function()
                                dialog = Application.OpenForms.Cast(Of Form)().ToArray().FirstOrDefault(Function(f) f.GetType().Name = "DialogForm")
                                Return dialog IsNot Nothing
                            End Function))
        ' Mono's file dialog keeps its name box and Open button in private fields.
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim owner As Object = dialog.GetType().GetField("owner", flags).GetValue(dialog)
        dialog.Invoke(New Action(Sub()
                                     CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(owner), ComboBox).Text = fls
                                     CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(owner), Button).PerformClick()
                                 End Sub))
        Dim caption As String = If(awaitBox, CloseMessageBox(), Nothing)
        mMain.EndInvoke(started)
        Return caption
    End Function

    ''' <summary>The program ends by closing its window, which shuts the loader down.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        OnUI(AddressOf mMain.Close)
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramFixture)
End Class

''' <summary>The board stand-in from stubs/ICB2Board, started as its own process on a loopback address.</summary>
Public Class Board
    Implements IDisposable

    Private mProcess As Process
    Private mLines As New List(Of String)

    Public Sub New(ByVal address As String, Optional ByVal version As String = "ICB2 test board")
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ICB2Board.exe")
        mProcess = New Process()
        mProcess.StartInfo = New ProcessStartInfo("mono", """" & exe & """ " & address & " """ & version & """")
        mProcess.StartInfo.UseShellExecute = False
        mProcess.StartInfo.RedirectStandardOutput = True
        AddHandler mProcess.OutputDataReceived, Sub(s, e)
                                                    If e.Data IsNot Nothing Then SyncLock mLines : mLines.Add(e.Data) : End SyncLock
                                                End Sub
        mProcess.Start()
        mProcess.BeginOutputReadLine()
        ProgramFixture.WaitFor(Function() Lines.Length > 0)
    End Sub

    ''' <summary>What the board printed: its start line, then "begin flash" and each record it kept.</summary>
    Public ReadOnly Property Lines() As String()
        Get
            SyncLock mLines
                Return mLines.ToArray()
            End SyncLock
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        mProcess.Kill()
        mProcess.WaitForExit()
    End Sub
End Class
