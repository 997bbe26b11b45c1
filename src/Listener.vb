Imports System.Net
Imports System.Net.Sockets
Imports System.Threading


''' <summary>
''' Background UDP receiver that passes each datagram to Loader.ParseMessage. One shared instance.
''' </summary>
Public Class Listener

    Private mListenThread As Thread
    Private mListenSocket As Socket = Nothing
    Private mListenEndPoint As IPEndPoint
    Private mListenAddress As IPAddress
    Private mListenPort As Integer
    Private mLoader As Loader
    Private mKeepListening As Int64 = 0
    Private mListenerOnline As Int64 = 0


    Public Sub New()

        mListenThread = New Thread(AddressOf listen)
        StartListener()
        ' Blocks until the thread reports 1 (bound) or -1 (bind failed). On failure mInstance
        ' stays Nothing, so GetInstance returns Nothing.
        While (Interlocked.Read(mListenerOnline) = 0)
            Thread.Sleep(1)
        End While
        If (Interlocked.Read(mListenerOnline) = 1) Then
            mInstance = Me
        Else
            mInstance = Nothing
        End If

    End Sub

    Private Shared mInstance As Listener = Nothing

    Public Shared Function GetInstance() As Listener
        If mInstance Is Nothing Then
            ' The constructor stores itself in mInstance.
            Dim newListener As New Listener
        End If
        Return mInstance
    End Function

    Private Sub listen()

        Dim numbytes As Integer = 0
        Dim Buffer(1600) As Byte
        Dim ipbytes() As Byte

        'We will listen on port 20100 + IP Address remainder
        'We will listen on the ICB2's IP Address. Since we don't want
        'to generate too many ARP table entries in the small network,
        'we will change the 4th quad to 100

        mLoader = Loader.GetInstance()
        ipbytes = mLoader.getICB2IPAddr().GetAddressBytes()
        mListenPort = 20100 + ipbytes(3)
        ipbytes(3) = 100
        mListenAddress = New IPAddress(ipbytes)
        mListenEndPoint = New IPEndPoint(mListenAddress, mListenPort)
        mListenSocket = New Socket(mListenAddress.AddressFamily, SocketType.Dgram, ProtocolType.Udp)
        ' The 500 ms timeout makes the loop re-check mKeepListening twice a second, which keeps
        ' within Delete's 1000 ms Join.
        mListenSocket.ReceiveTimeout = 500

        Try
            mListenSocket.Bind(mListenEndPoint)
        Catch e As Exception
            mListenSocket.Close()
            mListenSocket = Nothing
            Interlocked.Decrement(mListenerOnline)
            MessageBox.Show("Could not bind a socket to " & mListenEndPoint.ToString(), "Bind Failed", MessageBoxButtons.OK)
            Exit Sub
        End Try

        Thread.CurrentThread.Name = "Listening to " & mLoader.getICB2IPAddr().ToString()

        ' Raised only after a successful bind, so the waiting constructor can tell success from
        ' the -1 set on failure.
        Interlocked.Increment(mListenerOnline)
        While (Interlocked.Read(mKeepListening) > 0)

            Try
                numbytes = mListenSocket.Receive(Buffer)
            Catch e As SocketException
                numbytes = 0
                ' The receive timeout is 10060 on Windows and 10035 (would block) under Mono. Any
                ' other socket error, such as a reset left by an earlier datagram, also only ends
                ' this pass, and listening goes on until Delete stops it.
            End Try

            If (numbytes > 0) Then
                mLoader.ParseMessage(numbytes, Buffer)
            End If

        End While

        mListenSocket.Close()
        mListenThread = Nothing
        mInstance = Nothing


    End Sub

    Private Sub StartListener()

        If (Interlocked.Read(mKeepListening) > 0) Then
            Exit Sub
        Else
            Interlocked.Increment(mKeepListening)
            mListenThread.Start()

        End If

    End Sub

    Public Sub Delete()


        mKeepListening = 0
        mListenThread.Join(1000)


    End Sub

End Class
