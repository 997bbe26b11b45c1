' Stand-in for an ICB2 board, a device that is not rebuilt here. It plays one board for the flash
' loader on the address given on its command line, with the version text given there too:
'     ICB2Board.exe 127.0.0.5 "ICB2 v1.0"
' It receives on port 20042 of that address and replies where the loader's Listener listens: the
' same address with its 4th number 100, port 20100 + its 4th number. It prints each record it
' keeps, and each version query and begin-flash it answers.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Board

    Sub Main(ByVal args() As String)
        Dim address As IPAddress = IPAddress.Parse(args(0))
        Dim version As String = If(args.Length > 1, args(1), "ICB2 board stand-in")
        Dim listenerBytes() As Byte = address.GetAddressBytes()
        Dim listenerPort As Integer = 20100 + listenerBytes(3)
        listenerBytes(3) = 100
        Dim listenerEndPoint As New IPEndPoint(New IPAddress(listenerBytes), listenerPort)
        Dim socket As New UdpClient(New IPEndPoint(address, 20042))
        Console.WriteLine("ICB2 board " & address.ToString() & " running " & version)

        While True
            Dim sender As IPEndPoint = Nothing
            Dim message() As Byte = socket.Receive(sender)
            Dim reply() As Byte = Nothing
            Select Case message(0)
                Case 1 'R_Version: type byte, version text, zero byte
                    Console.WriteLine("version asked")
                    reply = New Byte() {1}.Concat(Encoding.ASCII.GetBytes(version)).Concat(New Byte() {0}).ToArray()
                Case 250 'SetBeginFlash: a new image starts
                    Console.WriteLine("begin flash")
                    reply = New Byte() {250}
                Case 251 'SetHexRecord: the record line without its first character
                    Dim record As String = ":" & Encoding.ASCII.GetString(message, 1, message.Length - 1)
                    If record.Length >= 9 AndAlso record.Substring(7, 2) Like "0[0-5]" Then
                        Console.WriteLine(record)
                        reply = New Byte() {251, 1}
                    Else
                        Console.WriteLine("invalid record type: " & record)
                        reply = New Byte() {251, 2}
                    End If
            End Select
            If reply IsNot Nothing Then socket.Send(reply, reply.Length, listenerEndPoint)
        End While
    End Sub

End Module
