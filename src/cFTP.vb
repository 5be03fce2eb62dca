' Drives an FTP session over a TCP control connection: a constructor connects and reads the 220
' greeting, IdVerify logs in with USER and PASS, and the other public methods send one command
' each and test the first characters of the reply code. Each listing, download or upload first
' calls cmdPasv2Port, which sends PASV, takes the port from the 227 reply and opens a second
' TcpClient to the control address. The command is then sent, data moves on that second stream,
' and a closing 226 reply is read from the control channel. Failures are mostly reported by
' raising ErrorOccured with an EC code instead of throwing, while commands and replies are echoed
' through ServerCalled and ServerReplied. GetResponse appends every reply to mFTPResponse, which
' the PASV parser reads and the FTPResponse property drains, and mBytes is one scratch buffer that
' every send and receive overwrites.
Option Strict On
Option Explicit On

Public Class cFTP
    'Error Codes:
    Enum EC
        NoError = 0
        BuildConnectionFailed = 1
        ConnectionClosingFailed = 2
        DirListFailed = 3
        ProttectedChannelFailed = 4
        DownloadFailed = 5
        UploadFailed = 6
        FTPCommandFailed = 7
        FTPGetFileFailed = 8
        FTPPutFileFailed = 9
        InvalidEntry = 30
        ServerImproper = 31
        ServerRejectedUser = 32
        ServerRejectedPass = 33
        ServerDeniedDirList = 34
        InvalidFileLength = 35
        DownUpLoadFailure = 36
        UnknownError = 9999
    End Enum
    Event ErrorOccured(ByVal ErrorCode As Integer, ByVal ErrMessage As String)
    Event ServerReplied(ByVal ServerReply As String)
    Event ServerCalled(ByVal CallMsg As String) 'May not need it
    ''' <summary>
    ''' intTotalFile is the expected size; it is 0 when a download reads until the server stops
    ''' sending, and for uploads it is the local file length.
    ''' </summary>
    Event Transferring(ByVal intTransferred As Integer, ByVal intTotalFile As Integer)
    'Declare internal variables:
    Private mTCPClient As New Net.Sockets.TcpClient 'for recv
    Private mNetStream As Net.Sockets.NetworkStream
    ''' <summary>
    ''' Shared scratch buffer: each command send and each socket read replaces it, so its contents
    ''' only matter until the next call that uses it.
    ''' </summary>
    Private mBytes As Byte()
    Private intBytesRec As Long
    Private mDataStream As Net.Sockets.NetworkStream
    Private mTCPData As New Net.Sockets.TcpClient
    Private mServerAddr As Net.IPAddress 'Server IP address
    Private mFTPPort As Integer = 21 'Server control port
    Private mConnected As Boolean = False '(False)The connection has been bulid or not.
    ''' <summary>
    ''' Grows with every reply GetResponse reads and is cleared only when FTPResponse is read, so it
    ''' can hold several replies at once.
    ''' </summary>
    Private mFTPResponse As String
    Public ReadOnly Property ServerAddress() As Net.IPAddress
        Get
            Return mServerAddr
        End Get
    End Property
    Public ReadOnly Property FTPPort() As Integer
        Get
            Return mFTPPort
        End Get
    End Property
    Public ReadOnly Property Connected() As Boolean
        Get
            Return mConnected
        End Get
    End Property
    ''' <summary>
    ''' Reading this property empties the stored replies, so a second read returns only what has
    ''' arrived since the first.
    ''' </summary>
    Public ReadOnly Property FTPResponse() As String
        Get
            Dim cResponse As String
            cResponse = mFTPResponse
            mFTPResponse = ""
            Return cResponse
        End Get
    End Property
    Public Delegate Sub DnsCallback(ByVal ar As IAsyncResult)
    Public Sub New(ByVal ServerAddr As Net.IPAddress, ByVal FtpPort As Integer)
        'Start connection with BuildConnection
        Call BuildConnection(ServerAddr, FtpPort)
    End Sub
    Public Sub New(ByVal ServerAddr As String, ByVal FtpPort As Integer)
        ' Resolve the server name to a IP address
        Try
            ' Only the first resolved address is used. BuildConnection catches its own errors, so
            ' this handler mostly sees failures from the name lookup.
            Call BuildConnection(System.Net.Dns.Resolve(ServerAddr).AddressList(0), FtpPort)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' Nothing is connected at this point, so Dispose only calls Close, which returns at
            ' once.
            Call Dispose()
        End Try
    End Sub
    Public Sub New()
    End Sub

    Protected Sub Dispose()
        'The client will call dispose if the connection is not established
        If mConnected = False Then
            Call Close()
        End If
    End Sub
    Private Sub BuildConnection(ByVal ServerAddr As Net.IPAddress, ByVal FtpPort As Integer)
        ' Values outside the TCP port range raise InvalidEntry and leave the object unconnected.
        If FtpPort <= 0 Or FtpPort > 65535 Then
            'Port number must be between 1 and 65535!
            RaiseEvent ErrorOccured(EC.InvalidEntry, "Port number must be between 1 and 65535!")
            Exit Sub
        End If
        mServerAddr = ServerAddr
        mFTPPort = FtpPort
        'Connect to the FTP server.
        Try
            mTCPClient.Connect(ServerAddr, FtpPort)
            mNetStream = mTCPClient.GetStream()
            'Server from Control channel response:
            Dim cResponse As String
            cResponse = Me.GetResponse
            ' A greeting that begins "220" without a space is the first line of a multi-line
            ' greeting, so one more reply is read to take in the rest. A reply shorter than four
            ' characters makes Substring throw, and the catch below reports BuildConnectionFailed.
            If cResponse.Substring(0, 4) <> "220 " Then
                If cResponse.Substring(0, 3) = "220" Then
                    Call GetResponse()
                Else
                    RaiseEvent ErrorOccured(EC.ServerImproper, "Serever replied improperly during connection!")
                End If
            End If
            ' Reached even after ServerImproper is raised, so Connected is True whenever the TCP
            ' connect and the greeting read succeed.
            mConnected = True
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.BuildConnectionFailed, ex.ToString)
            Exit Sub
        End Try
    End Sub
    Public Sub Close()
        'User can call close expicitly or wait for dispose to be called.
        If mConnected = False Then
            Exit Sub
        End If
        mBytes = Nothing
        Try
            mBytes = System.Text.Encoding.ASCII.GetBytes("QUIT" & vbCrLf)
            ' QUIT is sent so the server ends the session before the socket is closed below.
            mNetStream.Write(mBytes, 0, mBytes.Length)
            Call GetResponse()
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.ConnectionClosingFailed, ex.ToString)
            Exit Sub
        Finally
            ' This runs in Finally, so the socket is closed and the object counts as disconnected
            ' even when QUIT fails.
            'Release resources
            mTCPClient.Close()
            mConnected = False
        End Try
    End Sub

    Public Function GetResponse() As String
        Dim Reply, NowGot As String
        'Receive all the data
        Do
            ' ReceiveBufferSize is used as the upper bound of New Byte(), so the array has one
            ' more element than Read is asked to fill.
            mBytes = New [Byte](mTCPClient.ReceiveBufferSize) {}
            intBytesRec = mNetStream.Read(mBytes, 0, mTCPClient.ReceiveBufferSize)
            NowGot = System.Text.Encoding.ASCII.GetString(mBytes, 0, CInt(intBytesRec))
            ' Reply starts as Nothing; VB string concatenation treats that as empty, so the first
            ' chunk needs no special case.
            Reply += NowGot
        Loop While mNetStream.DataAvailable
        If Reply.Length > 0 Then
            RaiseEvent ServerReplied(Reply)
        End If
        mFTPResponse += Reply
        Return Reply
    End Function
    Private Function NoCrLf(ByVal cArg As String) As String
        If cArg Is Nothing Then Return cArg
        ' Removing CR and LF keeps user text inside one command line, so it cannot end the line
        ' and start a second command.
        Return cArg.Replace(vbCr, "").Replace(vbLf, "")
    End Function
    Public Sub IdVerify(ByVal strID As String, ByVal strPW As String)
        'Verify the user for login.
        Dim Response As String
        If mConnected = False Then
            Exit Sub
        End If
        ' strID must not be Nothing, because its Length is read without a check; an empty ID
        ' becomes anonymous.
        If strID.Length = 0 Then
            strID = "anonymous"
        End If
        Response = "USER " & NoCrLf(strID) & vbCrLf
        RaiseEvent ServerCalled(Response)
        mBytes = System.Text.Encoding.ASCII.GetBytes(Response)
        mNetStream.Write(mBytes, 0, mBytes.Length)
        Response = Me.GetResponse
        ' USER must be answered with 331 (password needed). Any other reply, including 230 for a
        ' login that needs no password, is reported as a rejected user.
        If Response.Substring(0, 4) <> "331 " Then
            RaiseEvent ErrorOccured(EC.ServerRejectedUser, "Server rejected user " & strID & "!")
            Exit Sub
        End If
        Response = "PASS " & NoCrLf(strPW) & vbCrLf
        ' The event shows a masked line so handlers never receive the real password.
        RaiseEvent ServerCalled("PASS ****" & vbCrLf)
        mBytes = System.Text.Encoding.ASCII.GetBytes(Response)
        mNetStream.Write(mBytes, 0, mBytes.Length)
        Response = Me.GetResponse
        If Response.Substring(0, 4) <> "230 " Then
            RaiseEvent ErrorOccured(EC.ServerRejectedPass, "Incorrect password! Server rejected password...")
            ' A rejected password ends the whole session, so the caller has to construct a new
            ' object to try again.
            Call Close()
            Exit Sub
        Else
            ' Lets queued messages run and then takes in any extra text, such as more lines of the
            ' 230 welcome, so it does not stay in front of the next command's reply.
            System.Windows.Forms.Application.DoEvents()
            If mNetStream.DataAvailable Then Call Me.GetResponse()
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing when not connected, when LIST is refused or when an exception is caught. The
    ''' listing is still returned if the final 226 check fails.
    ''' </summary>
    Public Function DirList(Optional ByVal cDirectory As String = "..") As String
        'Change directory if cDirectory = "..": no changing.
        Dim DataPort As Integer
        Dim mMemStream As New IO.MemoryStream
        Dim strList As String
        If Not mConnected Then Exit Function
        'Conect the data channel
        Try
            ' The data connection must be open before LIST, because the server sends the listing
            ' on the passive port right after replying.
            DataPort = cmdPasv2Port()
            'Get the list in a long string for output:
            Dim cResponse As String
            ' The default ".." is treated as a flag meaning the current directory with the "-aL"
            ' options, not a path to the parent directory.
            If cDirectory = ".." Then
                cResponse = "LIST -aL" & vbCrLf
            Else
                cResponse = "LIST " & NoCrLf(cDirectory) & vbCrLf
            End If
            RaiseEvent ServerCalled(cResponse)
            mBytes = System.Text.Encoding.ASCII.GetBytes(cResponse)
            mNetStream.Write(mBytes, 0, mBytes.Length)
            cResponse = Me.GetResponse
            ' Any 1xx preliminary reply (for example 150) means the server is about to send data.
            If Left(cResponse, 1) <> "1" Then
                RaiseEvent ErrorOccured(EC.ServerDeniedDirList, "Server denied DirListCommand!")
                Exit Function
            End If
            mMemStream = Me.GetInfo(DataPort)
            strList = System.Text.Encoding.ASCII.GetString(mMemStream.ToArray(), 0, CInt(mMemStream.Length))
            cResponse = Me.GetResponse
            If cResponse.Substring(0, 4) <> "226 " Then
                RaiseEvent ErrorOccured(EC.ServerDeniedDirList, "Server denied DirListCommand!")
            End If
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.DirListFailed, ex.ToString)
        End Try
        Return strList
    End Function
    ''' <summary>
    ''' Returns the data port, or 0 when not connected. On an exception a message box is shown and
    ''' whatever part of the port had been computed is returned.
    ''' </summary>
    Public Function cmdPasv2Port() As Integer
        If Not mConnected Then Exit Function
        mBytes = Nothing
        Dim cBuffer As String
        Dim Res As String
        Dim Port As Integer
        cBuffer = "PASV" & vbCrLf
        RaiseEvent ServerCalled(cBuffer)
        mBytes = System.Text.Encoding.ASCII.GetBytes(cBuffer)
        Try
            mNetStream.Write(mBytes, 0, mBytes.Length)
            'Get the response from server, and resolve the port number D and idx:
            Res = Me.GetResponse
            ' If the first reply is not 227, one more reply is read. The parsing below uses the
            ' last ")" and comma in mFTPResponse either way.
            If Res.Substring(0, 4) <> "227 " Then
                Res = Me.GetResponse
            End If
            Dim cPtrStr As String = mFTPResponse
            Dim idx As Integer, idx2 As Integer
            ' The 227 reply ends "(h1,h2,h3,h4,p1,p2)". Text between the last comma and the last
            ' ")" is p2, and the port is 256*p1+p2.
            idx = cPtrStr.LastIndexOf(",")
            idx2 = cPtrStr.LastIndexOf(")")
            Port = CType(cPtrStr.Substring(idx + 1, idx2 - idx - 1), Integer)

            ' cBuffer is the stored reply from its second character up to just before the last
            ' comma, so its indexes are one less than cPtrStr's. Its last comma comes before p1,
            ' and idx2-idx-2 is p1's length. Example: "...,19,137)" gives 256*19+137 = 5001.
            cBuffer = cPtrStr.Substring(1, idx - 1)
            idx2 = idx
            idx = cBuffer.LastIndexOf(",")
            Port = 256 * CInt(cBuffer.Substring(idx + 1, idx2 - idx - 2)) + Port
            ' Connects to the control connection's address, not to the h1-h4 address in the reply,
            ' using the port just computed.
            mTCPData = New Net.Sockets.TcpClient(mServerAddr.ToString, Port)
            mTCPData.ReceiveBufferSize = 16384
            mDataStream = mTCPData.GetStream
        Catch ex As Exception
            MsgBox(ex.Message, , "BibI")
        End Try
        Return Port
    End Function
    ''' <summary>
    ''' BytesWillRec = 0 reads until the server closes the data connection. A positive value
    ''' reads until that many bytes have come or the connection closes. A negative value raises
    ''' InvalidFileLength and returns Nothing.
    ''' </summary>
    Private Function OtherPortGet(ByVal intDataPort As Integer, Optional ByVal BytesWillRec As Long = 0) As IO.MemoryStream
        Dim CountBytesRec As Long
        Dim mMemStream As New IO.MemoryStream
        ' Checked before reading, so a negative length returns Nothing without touching the data
        ' socket.
        If BytesWillRec < 0 Then
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid file length!")
            Exit Function
        End If
        Try
            mBytes = New [Byte](mTCPData.ReceiveBufferSize) {}
            ' One read always happens first, even when 0 bytes are expected, so this call blocks
            ' until the server sends data or closes the connection.
            intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
            mMemStream.Write(mBytes, 0, CInt(intBytesRec))
            CountBytesRec = intBytesRec
            RaiseEvent Transferring(CInt(CountBytesRec), CInt(BytesWillRec))
            If BytesWillRec = 0 Then
                ' Poll with -1 waits until the socket is readable. When the server closes the
                ' connection, Available is 0 and the loop ends, so the length is not needed in
                ' this mode.
                Do While mTCPData.Client.Poll(-1, Net.Sockets.SelectMode.SelectRead) And mTCPData.Available > 0
                    mBytes = New [Byte](mTCPData.ReceiveBufferSize) {}
                    intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                    mMemStream.Write(mBytes, 0, CInt(intBytesRec))
                    CountBytesRec += intBytesRec
                    RaiseEvent Transferring(CInt(CountBytesRec), CInt(BytesWillRec))
                    Beep()
                    System.Windows.Forms.Application.DoEvents()
                Loop
            Else
                ' A Read that returns 0 means the server closed the data connection, which ends
                ' the loop even when fewer bytes than declared have arrived.
                Do While CountBytesRec < BytesWillRec And intBytesRec > 0
                    mBytes = New [Byte](mTCPData.ReceiveBufferSize) {}
                    intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                    mMemStream.Write(mBytes, 0, CInt(intBytesRec))
                    CountBytesRec += intBytesRec
                    RaiseEvent Transferring(CInt(CountBytesRec), CInt(BytesWillRec))
                Loop
            End If
            ' Closing the data client here means every transfer needs a new cmdPasv2Port call. Any
            ' exception leaves the result as Nothing.
            OtherPortGet = mMemStream
            mTCPData.Close()
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.DownloadFailed, ex.ToString)
            Exit Function
        End Try
    End Function
    Private Function OtherPortPut1(ByVal intDataPort As Integer, ByVal strFN As String, Optional ByVal BytesWillRec As Long = 0) As IO.MemoryStream
        Dim CountBytesRec As Long
        Dim intSendBuf As Integer
        Dim mMemStream1 As New IO.MemoryStream
        If BytesWillRec < 0 Then
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid declared file length!")
            Exit Function
        End If
        Try
            ' ReDim with upper bound n gives n+1 elements, so mBytes is one element longer than
            ' the file.
            ReDim mBytes(CInt(FileLen(strFN)))
            Dim StreamtoSend As IO.FileStream
            StreamtoSend = IO.File.OpenRead(strFN)
            intBytesRec = StreamtoSend.Read(mBytes, 0, CInt(FileLen(strFN)))
            intSendBuf = 16384
            Do While CountBytesRec < mBytes.Length
                RaiseEvent Transferring(CInt(CountBytesRec), CInt(FileLen(strFN)))
                ' Chunks are 16384 bytes; on the last pass the size shrinks to whatever is left.
                If ((mBytes.Length) - CountBytesRec) < 16384 Then
                    intSendBuf = CInt(mBytes.Length - CountBytesRec)
                End If
                mMemStream1.Write(mBytes, CInt(CountBytesRec), intSendBuf)
                mMemStream1.WriteTo(mDataStream)
                CountBytesRec = CountBytesRec + intSendBuf
                System.Windows.Forms.Application.DoEvents()
            Loop
            RaiseEvent Transferring(CInt(CountBytesRec), CInt(FileLen(strFN)))
            mDataStream.Close()
            OtherPortPut1 = mMemStream1
            StreamtoSend.Close()
            mMemStream1.Close()
            mTCPData.Close()
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.UploadFailed, ex.ToString)
            Exit Function
        End Try
    End Function
    Private Function OtherPortPut(ByVal intDataPort As Integer, ByVal strFN As String, Optional ByVal BytesWillRec As Long = 0) As IO.MemoryStream
        Dim mMemStream As New IO.MemoryStream
        If BytesWillRec < 0 Then
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid declared file length!")
            Exit Function
        End If
        Try
            ' As in OtherPortPut1, the array holds one element more than the file, and the write
            ' below sends Length - 1 bytes, which is exactly the file.
            ReDim mBytes(CInt(FileLen(strFN)))
            Dim StreamtoSend As IO.FileStream
            StreamtoSend = IO.File.OpenRead(strFN)
            intBytesRec = StreamtoSend.Read(mBytes, 0, CInt(FileLen(strFN)))
            mMemStream.Write(mBytes, 0, mBytes.Length - 1)
            mMemStream.WriteTo(mDataStream)
            ' Closing the data stream marks the end of the file for the server, which then sends
            ' its closing reply on the control channel.
            mDataStream.Close()
            OtherPortPut = mMemStream
            StreamtoSend.Close()
            mMemStream.Close()
            mTCPData.Close()
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.UploadFailed, ex.ToString)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing when not connected or when sending fails; otherwise returns the raw reply
    ''' text, which callers test by its leading code.
    ''' </summary>
    Public Function FtpCommand(ByVal strCommand As String) As String
        'First checks to see if user is connected. Then sends the command and returns the server reply.
        If Not mConnected Then Exit Function
        Try
            mBytes = Nothing
            strCommand = NoCrLf(strCommand)
            RaiseEvent ServerCalled(strCommand & vbCrLf)
            mBytes = System.Text.Encoding.ASCII.GetBytes(strCommand & vbCrLf)
            mNetStream.Write(mBytes, 0, mBytes.Length)
            Return Me.GetResponse
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.FTPCommandFailed, ex.ToString)
            Exit Function
        End Try
    End Function
    Public Function FtpGetFile(ByVal strFile As String, ByVal strDest As String, ByVal intSize As Long) As IO.MemoryStream
        Dim Bytes As Byte()
        Dim DataPort As Integer
        Dim mMemStream As New IO.MemoryStream
        If Not mConnected Then Exit Function
        Try
            ' Binary type is requested so the server sends the file bytes unchanged. The reply to
            ' TYPE is not checked.
            FtpCommand("TYPE I")
            DataPort = cmdPasv2Port()
            If Left(FtpCommand("RETR " & strFile), 1) <> "1" Then
                RaiseEvent ErrorOccured(EC.FTPGetFileFailed, "Server refused RETR " & strFile & "!")
                Exit Function
            End If
            ' intSize is the expected length; 0 reads until the server closes the connection. If
            ' OtherPortGet returns Nothing, ToArray throws and the catch reports FTPGetFileFailed.
            mMemStream = OtherPortGet(DataPort, intSize)
            Bytes = mMemStream.ToArray
            ' File.Create replaces any existing file at strDest.
            Dim fs As IO.FileStream = IO.File.Create(strDest)
            fs.Write(Bytes, 0, Bytes.Length)
            fs.Close()
            FtpGetFile = mMemStream
            Dim Res As String
            Res = Me.GetResponse
            ' Both the local file and the returned stream are already set up before this check, so
            ' a 226 failure only raises an event.
            If Res.Substring(0, 4) <> "226 " Then
                RaiseEvent ErrorOccured(EC.DownUpLoadFailure, "Transfer failure!")
            End If
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.FTPGetFileFailed, ex.ToString)
            Exit Function
        End Try
    End Function
    Public Function FtpPutFile(ByVal strFile As String, ByVal strDest As String, ByVal intSize As Long) As IO.MemoryStream
        'strDest: Only name of the destination file in relative path,
        'not a full path.
        Dim DataPort As Integer
        Dim Res As String
        Dim index0, index1 As Short
        Dim mMemStream As New IO.MemoryStream
        If Not mConnected Then Exit Function
        Try
            ' Switch to binary mode
            Res = FtpCommand("TYPE I")
            DataPort = cmdPasv2Port()
            Res = FtpCommand("STOR " & strDest)
            If Left(Res, 1) <> "1" Then
                RaiseEvent ErrorOccured(EC.FTPPutFileFailed, "Server refused STOR " & strDest & "!")
                Exit Function
            End If
            'Parse the string to get the IP address on the Server
            'that stores the Server's Passive data port
            index0 = CShort(mFTPResponse.LastIndexOf(")", mFTPResponse.Length - 1))
            index1 = CShort(mFTPResponse.LastIndexOf("(", index0))
            index0 = CShort(mFTPResponse.IndexOf(" ", index1))
            Res = mFTPResponse.Substring(index1 + 1, index0 - index1 - 1)
            ' STOR has to be accepted with 1xx before bytes go out on the data connection opened
            ' by cmdPasv2Port.
            mMemStream = OtherPortPut(DataPort, strFile, intSize)
            FtpPutFile = mMemStream
            Res = Me.GetResponse()
            If Res.Substring(0, 4) <> "226 " Then
                RaiseEvent ErrorOccured(EC.DownUpLoadFailure, "Transfer failure!")
            End If
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.FTPPutFileFailed, ex.ToString)
            Exit Function
        End Try
    End Function
    'LIST strFN
    Public Function FileDet(ByVal strFN As String) As String
        Dim DataPort As Integer
        Dim mMemStream As New IO.MemoryStream
        If Not mConnected Then Exit Function
        'Connect the data channel
        Try
            DataPort = cmdPasv2Port()
            Dim cResponse As String
            cResponse = "LIST " & NoCrLf(strFN) & vbCrLf
            RaiseEvent ServerCalled(cResponse)
            mBytes = System.Text.Encoding.ASCII.GetBytes(cResponse)
            mNetStream.Write(mBytes, 0, mBytes.Length)
            ' Unlike DirList, the path is always sent, even when it is "..".
            If Left(Me.GetResponse, 1) <> "1" Then
                RaiseEvent ErrorOccured(EC.ServerDeniedDirList, "Server denied DirListCommand!")
                Exit Function
            End If
            'Get the list in a long string for output:
            mMemStream = Me.GetInfo(DataPort)
            ' Assigned before the 226 check, so the listing is still returned when that check
            ' fails.
            FileDet = System.Text.Encoding.ASCII.GetString(mMemStream.ToArray(), 0, CInt(mMemStream.Length))
            cResponse = Me.GetResponse
            If cResponse.Substring(0, 4) <> "226 " Then
                RaiseEvent ErrorOccured(EC.ServerDeniedDirList, "Server denied DirListCommand!")
                Exit Function
            End If
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.DirListFailed, ex.ToString)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Reads the data connection the same way as OtherPortGet but raises no Transferring events; it
    ''' is used for directory listings.
    ''' </summary>
    Private Function GetInfo(ByVal intDataPort As Integer, Optional ByVal BytesWillRec As Long = 0) As IO.MemoryStream
        Dim CountBytesRec As Long
        Dim mMemStream As New IO.MemoryStream
        If BytesWillRec < 0 Then
            RaiseEvent ErrorOccured(EC.InvalidFileLength, "Invalid file length!")
            Exit Function
        End If
        Try
            mBytes = New [Byte](mTCPData.ReceiveBufferSize) {}
            intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
            mMemStream.Write(mBytes, 0, CInt(intBytesRec))
            CountBytesRec = intBytesRec
            If BytesWillRec = 0 Then
                Do While mTCPData.Client.Poll(-1, Net.Sockets.SelectMode.SelectRead) And mTCPData.Available > 0
                    mBytes = New [Byte](mTCPData.ReceiveBufferSize) {}
                    intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                    mMemStream.Write(mBytes, 0, CInt(intBytesRec))
                    CountBytesRec += intBytesRec
                    Beep()
                    System.Windows.Forms.Application.DoEvents()
                Loop
            Else
                Do While CountBytesRec < BytesWillRec And intBytesRec > 0
                    mBytes = New [Byte](mTCPData.ReceiveBufferSize) {}
                    intBytesRec = mDataStream.Read(mBytes, 0, mTCPData.ReceiveBufferSize)
                    mMemStream.Write(mBytes, 0, CInt(intBytesRec))
                    CountBytesRec += intBytesRec
                Loop
            End If
            GetInfo = mMemStream
            mTCPData.Close()
        Catch ex As Exception
            RaiseEvent ErrorOccured(EC.DownloadFailed, ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' MKD counts as success only with 257 and RMD only with 250. When not connected FtpCommand
    ''' returns Nothing, Left gives an empty string, and the result is False.
    ''' </summary>
    Public Function FolderOp(ByVal cName As String, Optional ByVal bCreate As Boolean = True) As Boolean
        If bCreate Then
            FolderOp = (Left(FtpCommand("MKD " & cName), 4) = "257 ")
        Else
            FolderOp = (Left(FtpCommand("RMD " & cName), 4) = "250 ")
        End If
    End Function
    Public Function RenameFile(ByVal cOldName As String, ByVal cNewName As String) As Boolean
        RenameFile = (Left(FtpCommand("RNFR " & cOldName), 4) = "350 ")
        ' VB's And evaluates both sides, so RNTO is sent even when RNFR did not get 350, but the
        ' result is True only if both codes match.
        RenameFile = RenameFile And (Left(FtpCommand("RNTO " & cNewName), 4) = "250 ")
        Return RenameFile
    End Function
    Public Function DeleteFile(ByVal cFileName As String) As Boolean
        ' Only a 250 reply counts as a successful delete.
        DeleteFile = (Left(FtpCommand("DELE " & cFileName), 4) = "250 ")
    End Function
End Class
