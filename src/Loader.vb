Imports System.Net.Sockets
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.IO
Imports System.Threading

Public Class Loader

    Public Const initialIPString As String = "192.168.0.0"
    '----------------------------------------------------------------------------------------
    'Loader() is the class constructor.  
    'Pre-condition:     the current thread name is undefined 
    'Post-condition:    the thread name is set
    Public Sub New()
        mListener = Nothing
        mSendAddress = Nothing
        ' Thread.Name can be set only once per thread. A second Loader built on the same thread
        ' would throw here, which creating it through GetInstance avoids.
        Thread.CurrentThread.Name = "Flash Loader" 'set thread name property
        mSendAddress = IPAddress.Parse(initialIPString)
        ' This handler drives the transfer. Each FlashWriteSuccess sends the next record, so only
        ' one record is outstanding at a time, and the next one leaves only after the board
        ' acknowledges the last.
        AddHandler FlashWriteSuccess, AddressOf SendHexRecord 'set FlashWriteSuccess handler
        mState.Set(FLASH_COMPLETE, False) 'clear flash complete flag in case of previous completion
    End Sub
    '----------------------------------------------------------------------------------------
    'Delete() is used by Loader.GUI to delete this class and its resources.
    'Pre-condition:     the class may be instantiated, with all resources bound and open
    'Post-condition:    class is deleted, resources deallocated
    Public Sub Delete()
        If Not mListener Is Nothing Then
            mListener.Delete() 'delete Listener
            mListener = Nothing 'set mListener to nothing
        End If
        If Not mSendSocket Is Nothing Then mSendSocket.Close() 'close the send socket
        Me.Finalize() 'finalize the class object
    End Sub
    '----------------------------------------------------------------------------------------
    'GetInstance() is used for singleton creation and retrieval
    'Pre-condition:     mInstance is undefined
    'Post-condition:    GetInstance() returns the mInstance pointer
    Public Shared Function GetInstance() As Loader
        If mInstance Is Nothing Then mInstance = New Loader
        Return mInstance
    End Function
    '----------------------------------------------------------------------------------------
    'ParseMessage() parses the first byte of the incoming packet and takes action based on
    'the first byte as type.
    'Pre-condition:     the class is instantiated, with all resources bound and open
    'Post-condition:    a packet has been parsed
    Public Sub ParseMessage(ByVal numBytes As Integer, ByVal msgBuff() As Byte)
        Select Case msgBuff(0) 'select type
            Case R_Version 'R_Version
                ' Byte 0 is the message type. The version text starts at byte 1 and ends at a zero
                ' byte.
                mVersion = DeserializeString(msgBuff, 1) 'deserialize the version string starting at index 1
                RaiseEvent GUIDataChanged() 'raise GUIDataChangedEvent
            ' The reply to SetBeginFlash sends the first record, because mNumRecordsFlashed is 0
            ' at that point.
            Case SetBeginFlash 'SetBeginFlash
                RaiseEvent FlashWriteSuccess() 'raise FlashWriteSuccessEvent
            Case SetHexRecord 'SetHexRecord
                ' For SetHexRecord replies, byte 1 is the result code.
                Select Case msgBuff(1) 'select return value
                    Case RECORD_WRITE_SUCCESS
                        ' A reply is counted only while a flash is running and records remain. A
                        ' repeated or late success reply therefore cannot push the count past
                        ' mNumRecords or send a record that does not exist.
                        If mState.Item(FLASH_IN_PROGRESS) AndAlso mNumRecordsFlashed < mNumRecords Then 'only count replies for records still outstanding
                            mNumRecordsFlashed += 1 'increment number records flashed
                            RaiseEvent FlashWriteSuccess() 'raise FlashWriteSuccessEvent
                        End If
                    Case RECORD_INVALID_TYPE
                        ' No FlashWriteSuccess is raised here, so sending stops. FLASH_IN_PROGRESS
                        ' is left set alongside FLASH_FAILED.
                        mFlashStateMessage = "Invalid hex record type. Flash aborted." 'set message
                        mState.Set(FLASH_FAILED, True) 'set flash failed condition    
                End Select
                ' Raised for every SetHexRecord reply, including replies that were not counted
                ' above.
                RaiseEvent FlashProgressChanged() 'raise FlashProgressChangedEvent
        End Select
    End Sub
    '----------------------------------------------------------------------------------------
    'DeserializeString() converts a byte (unsigned char) array into a string.
    'Pre-condition:     The index is set at the start of the string
    'Post-condition:    The string is deserialized
    'Parameter info:    index is passed by reference because it is incremented in the function
    Public Function DeserializeString(ByRef byteArray() As Byte, ByRef index As Integer) As String
        Dim start As Integer = index 'the start index is incremented 
        ' Stops at the first zero byte or at the last element, whichever comes first.
        While byteArray(index) <> 0 AndAlso index < byteArray.GetUpperBound(0) 'assuming that there is a null char, search for end index
            index += 1 'increment the index
        End While
        ' Leaves index one past the terminator, so a caller can continue with a following field.
        ' For bytes 1, "1", ".", "2", 0 read from index 1, the string is "1.2" and index ends at
        ' 5.
        index += 1 'increment the index one more to get return index 1 past
        Return System.Text.Encoding.ASCII.GetString(byteArray, start, index - start - 1) 'return the string from the byte array
    End Function
    '----------------------------------------------------------------------------------------
    'GetVersion() is used to retrieve the version string from the ICB2, called as part of
    'Loader.GUI's GUIDataChanged handler.
    'Pre-condition:     the class is instantiated, with all resources bound and open
    'Post-condition:    mVersion is returned
    Public Function GetVersion() As String
        Return mVersion
    End Function
    '----------------------------------------------------------------------------------------
    'WriteFlash() will be called by Loader.GUI's handlers for flash write events
    'Pre-condition:     the class is instantiated, with all resources bound and open
    'Post-condition:    all hex records are read into array
    Public Sub WriteFlash()
        ' Records, counters and state bits are all reset before SetBeginFlash goes out. The
        ' board's reply immediately starts SendHexRecord, which reads them.
        mRecords.Clear() 'reset record array
        ' mFilename must name a readable file. SetFilename only accepts names of files that exist.
        Dim fileInputStream As New StreamReader(mFilename) 'open the file
        While Not fileInputStream.EndOfStream 'while there is more data in the file
            ' Every line but a blank one becomes one record.
            Dim line As String = fileInputStream.ReadLine() 'read the next line
            If line <> "" Then mRecords.Add(line) 'add hex record to array
        End While
        fileInputStream.Close() 'close the file
        mNumRecords = mRecords.Count 'record number of hex records
        mNumRecordsFlashed = 0 'reset mNumRecordsFlashed to 0
        mState.Set(FLASH_IN_PROGRESS, True) 'write flash in progress
        mState.Set(FLASH_FAILED, False) 'clear flash failed bit
        mState.Set(FLASH_COMPLETE, False) 'clear flash complete bit
        mFlashStateMessage = "Sending hex records" 'set flash state message
        RaiseEvent FlashProgressChanged()
        RaiseEvent ShowProgressForm()
        ' Only this one byte is sent; the rest of mMsgBuff is ignored.
        mMsgBuff(0) = SetBeginFlash 'set first byte to SetBeginFlash type
        SendMessage(mMsgBuff, 1) 'send one byte to ICB2
    End Sub
    '---------------------------------------------------------------------------------
    'getNumRecords() returns the number of hex records
    'Pre-condition:     the number of records to be written to flash is known
    'Post-condition:    the number of records is returned
    Public Function getNumRecords() As Integer
        Return mNumRecords
    End Function
    '---------------------------------------------------------------------------------
    'GetFlashStateMessage returns the next message to Loader.GUI's GUIDataChanged() handler
    'for printing to the rich text box
    'Pre-condition:     the state has been set and the message has advanced
    'Post-condition:    the flash state message is returned
    Public Function GetFlashStateMessage() As String
        Return mFlashStateMessage
    End Function
    '----------------------------------------------------------------------------------
    'getNumRecordsFlashed() is called by Loader.GUI's FlashProgressChanged() handler
    'to set the progress bar status
    'Pre-condition:     mNumRecordsFlashed is set accurately.
    'Post-condition:    mNumRecordsFlashed is returned
    Public Function getNumRecordsFlashed() As Integer
        Return mNumRecordsFlashed
    End Function
    '-----------------------------------------------------------------------------------
    'GetState() is called by Loader.GUI to get the flash state.
    'Pre-condition:     the mState bitArray for the flash state is not empty
    'Post-condition:    the mState bitArray is returned
    Public Function GetState() As BitArray
        Return mState
    End Function
    '----------------------------------------------------------------------------------
    'ClearFlashComplete() clears the Flash Complete condition
    'Pre-condition:     the flash complete condition bit is set
    'Post-condition:    the flash complete condition bit is cleared
    Public Sub ClearFlashComplete()
        If mState.Item(FLASH_COMPLETE) Then mState.Set(FLASH_COMPLETE, False)
    End Sub
    '----------------------------------------------------------------------------------------
    'getICB2IPAddr() returns the currently set ICB2 IP Addr
    'Pre-condition:     the class is instantiated, with all resources bound and open
    'Post-condition:    the current IP Addr is returned
    Public Function getICB2IPAddr() As IPAddress
        Return mSendAddress
    End Function
    '----------------------------------------------------------------------------------------
    'setICB2IPAddr() sets the currently set ICB2 IP Addr
    Public Function setICB2IPAddr(ByVal addr As IPAddress) As Boolean
        Dim sendPingObj As New Ping 'create Ping object
        ' An unchanged address skips both pinging and rebinding. The address set by the
        ' constructor counts as the current one.
        If addr.Equals(mSendAddress) Then Return True 'ip addr unchanged, function return
        'ping the ICB2-LAN with a new IP. if ping succeeds, update socket and listener bindings 
        Dim pingReply As PingReply 'declare PingReply object
        Dim pingAttempt As Integer = 0 'initialize pingAttempt
        ' At most five pings are sent. On success pingAttempt stays below 5, which the check below
        ' relies on.
        While pingAttempt < 5 'attempt to ping 5 times
            pingReply = sendPingObj.Send(addr) 'execute ping to the addr
            If pingReply.Status <> IPStatus.Success Then pingAttempt += 1 'if ping failed, increment pingAttempt 
            If pingReply.Status = IPStatus.Success Then Exit While 'if ping succeeded, exit
        End While
        sendPingObj.Dispose() 'release the Ping object
        If pingAttempt >= 5 Then 'if the pings failed, alert user and defer
            MessageBox.Show(addr.ToString & " is not responding. IP unchanged.", "Ping Failed", MessageBoxButtons.OK)
            Return False
        Else 'alter create Listener and Socket bound to the ICB-LAN IP
            ' mSendAddress is changed before the Listener is created and put back if creation
            ' fails. A failed bind therefore leaves the old address in place.
            Dim oldIP As IPAddress = mSendAddress 'save current IP Addr in case of back-out
            mSendAddress = addr 'set IPAddr
            If Not mListener Is Nothing Then 'delete Listener if bound
                mListener.Delete() 'delete the Listener and its resources
                mListener = Nothing
            End If
            mListener = Listener.GetInstance() 'create the Listener with the new IP
            If mListener Is Nothing Then 'if binding failed, alert user and defer
                mSendAddress = oldIP
                MessageBox.Show("Could not bind a socket to " & addr.ToString, "Socket Bind Failure", MessageBoxButtons.OK)
                Return False
            Else 'socket bind was successful, reinitialize the send socket with the new IP
                ' The send socket is rebuilt only after the Listener is in place, so a bind
                ' failure leaves the previous socket and endpoint untouched.
                If Not mSendSocket Is Nothing Then mSendSocket.Close() 'close current socket
                mSendEndPoint = New IPEndPoint(mSendAddress, mSendPort) 'create new endpoint
                mSendSocket = New Socket(mSendEndPoint.AddressFamily, SocketType.Dgram, ProtocolType.Udp)
                QueryICB2Version() 'query the ICB2 version
                ' A new address discards the chosen file, so one must be picked again before
                ' flashing.
                ClearFilename() 'clear the filename
                Return True
            End If
        End If
    End Function
    '----------------------------------------------------------------------------------------
    'ClearFilename() clears mFilename 
    'Pre-condition:     mFilename contains a flash filename
    'Post-condition:    mFilename is cleared
    Public Sub ClearFilename()
        mFilename = ""
    End Sub
    '----------------------------------------------------------------------------------------
    'clearVersion() clears the version string
    Public Sub clearVersion()
        mVersion = ""
    End Sub
    '----------------------------------------------------------------------------------------
    'GetFilename() is called from the forms to get the filename.
    'Pre-condition:     the class is instantiated, with all resources bound and open
    'Post-condition:    mFilename is returned
    Public Function GetFilename() As String
        Return mFilename
    End Function
    '----------------------------------------------------------------------------------------
    'SetFilename() sets the filename to be read by the class, and raises an event
    'Pre-condition:     the class is instantiated, with all resources bound and open
    'Post-condition:    the filename is set, event raised
    Public Function SetFilename(ByVal file As String) As Boolean
        If My.Computer.FileSystem.FileExists(file) Then 'if the file exists
            mFilename = file 'set name of flash file
            RaiseEvent GUIDataChanged() 'raise GUIDataChanged event
            Return True
        End If
        Return False
    End Function
    '----------------------------------------------------------------------------------------
    'SendMessage() is used to send messages to the ICB2.
    'Pre-condition:     the class is instantiated, with all resources bound and open
    'Post-condition:    the message is sent
    Private Sub SendMessage(ByVal mBuff() As Byte, ByVal nBytes As Integer)
        ' Needs mSendSocket, which exists only after setICB2IPAddr has successfully switched to a
        ' different address.
        mSendSocket.SendTo(mBuff, nBytes, SocketFlags.None, mSendEndPoint)
    End Sub
    '----------------------------------------------------------------------------------------
    'QueryICB2Version() is used to query the ICB2 application version string
    'Pre-condition:     the class is instantiated, with all resources bound and open
    'Post-condition:    an R_Version message is sent.
    Private Sub QueryICB2Version()
        mMsgBuff(0) = R_Version
        SendMessage(mMsgBuff, 1)
    End Sub
    '----------------------------------------------------------------------------------------------
    'SendHexRecord() is used to send the next Hex Record to the ICB2. When the last Hex Record
    'is sent, the ICB2 is rebooted.
    'Pre-condition:     records remain to be sent to the ICB2
    'Post-condition:    the next hex record is sent
    Private Sub SendHexRecord()
        ' Reached when every record has been acknowledged. If the file had no lines, it is reached
        ' at once on the SetBeginFlash reply.
        If mNumRecordsFlashed >= mNumRecords Then
            mFlashStateMessage = "ICB2 is rebooting (8 sec delay)"          'set flash state message
            RaiseEvent FlashProgressChanged()                               'raise FlashProgressChangedEvent
            ' Blocks the thread that raised FlashWriteSuccess, which is the one that called
            ' ParseMessage, for the full 8 seconds while the board restarts.
            Thread.Sleep(8000)                                              'delay for 8 seconds
            mState.Set(FLASH_IN_PROGRESS, False)                            'clear In Progress bit
            mState.Set(FLASH_COMPLETE, True)                                'set Flash Complete bit
            mFlashStateMessage = "Flash complete"                           'set flash state message
            ClearFilename()                                                 'clear the filename
            ' The reply arrives as an R_Version message and updates mVersion, so the GUI shows the
            ' version running after the reboot.
            QueryICB2Version()                                              'query the version
            RaiseEvent GUIDataChanged()                                     'raise GUIDataChangedEvent
        Else
            ' The first character of each line is not sent; the type byte takes its place. For a
            ' 43-character line, recordLength is 42 and the message is 43 bytes: the type byte
            ' followed by characters 1 to 42. WriteFlash keeps no blank line, so each record holds at
            ' least one character.
            Dim recordLength As Integer = mRecords(mNumRecordsFlashed).Length - 1 'get a byte count
            Dim nextRecord() As Byte = System.Text.Encoding.ASCII.GetBytes(mRecords(mNumRecordsFlashed)) 'get a byte array
            ' A VB array bound is the upper index, so this holds Max(recordLength, 64) + 1 bytes,
            ' at least 65. Only recordLength + 1 of them are sent.
            Dim msgBuff(Math.Max(recordLength, 64)) As Byte                 'initialize the msgBuff large enough for the record
            msgBuff(0) = SetHexRecord                                       'set msgBuff(0) to SetHexRecord type
            Array.Copy(nextRecord, 1, msgBuff, 1, recordLength)             'copy the record into buff
            SendMessage(msgBuff, recordLength + 1)
        End If
    End Sub
    '----------------------------------------------------------------------------------------
    'class variables
    Private mListener As Listener                                       'Listener pointer
    ''' <summary>
    ''' Only bits 2, 3 and 4 are used, at the positions given by the FLASH_ constants.
    ''' </summary>
    Private mState As New BitArray(8)                                   'Loader state
    Private mFilename As String = ""                                    'string containing filename
    Private mVersion As String = ""                                     'string containing ICB2 version
    Private mMsgBytes As Integer                                        'number of message bytes
    ''' <summary>
    ''' Only single-byte messages use this buffer. Records go out in their own buffer, sized per
    ''' record.
    ''' </summary>
    Private mMsgBuff(1700) As Byte                                      'holds the message written to the ICB2
    Private mSendSocket As System.Net.Sockets.Socket                    'Socket on which all socket writes are performed
    Private mSendEndPoint As System.Net.IPEndPoint                      'IPEndpoint object for holding the IPEndpoint
    Private mSendAddress As IPAddress = Nothing                         'IPAddress object for holding the ICB2-LAN IP
    Private mSendPort As Integer = 20042                                'Port object
    Private mRecords As New List(Of String)                             'collection of Rec strings
    Private mNumRecords As Integer                                      'number of Rec strings
    Private mNumRecordsFlashed As Integer                               'number of records flashed
    Private mNumRecordsVerified As Integer                              'number of records verified
    Private mFlashProgress As FlashProgress
    Private mFlashStateMessage As String                                'Most recent flash state message
    Private Delegate Sub FlashWriteSuccessEventHandler()                'defines FlashWriteSuccessEventHandler
    Private Event FlashWriteSuccess As FlashWriteSuccessEventHandler    'fired on SetBeginFlash and SetHexRecord
    Public Event GUIDataChanged()                                       'defines GUIDataChangedEvent
    Public Event FlashProgressChanged()                                 'defines FlashProgressChangedEvent
    Public Event ShowProgressForm()                                     'defines ShowProgressFormEvent

    'singleton object
    Private Shared mInstance As Loader = Nothing                        'One instance of the Loader class

    'Message Types
    Private Const TYPE_FLASH_LOADER As Byte = 127                       'Flash Loader message type
    Private Const R_Version As Byte = 1                                 'Read version message type
    Private Const W_VerHexRecord As Byte = 123                          'Write version message type
    Private Const W_HexRecord As Byte = 125                             'Write hex record message type
    Private Const SetBeginFlash As Byte = 250                           'begin flash type
    Private Const SetHexRecord As Byte = 251                            'set hex record type

    'Read/Write success definitions 
    Private Const RECORD_WRITE_SUCCESS As Byte = 1                      'one means write success 
    ''' <summary>
    ''' Shares the value 2 with FLASH_IN_PROGRESS, but one is a reply code and the other a bit
    ''' position.
    ''' </summary>
    Private Const RECORD_INVALID_TYPE As Byte = 2                       '2 means invalid record type  
    Public Const FLASH_IN_PROGRESS As Byte = 2                          'flash in progress bit position
    Public Const FLASH_FAILED As Byte = 3                               'flash failed bit position     
    Public Const FLASH_COMPLETE As Byte = 4                             'flash complete bit position

End Class
