Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Relays one client's FTP control connection to a target server. It first checks the client's
''' login against the account store. It then keeps every path the client sends inside the account
''' folder on the target, and, when MapDataPort is set, carries data connections through a
''' PassiveListener.
''' </summary>
Friend NotInheritable Class FtpSession

    ''' <summary>
    ''' Replaced on each PASV reply or PORT command when MapDataPort is set. The Closed and Failed
    ''' handlers set it back to Nothing.
    ''' </summary>
    Private WithEvents DataLink As PassiveListener

    Private m_LinkID As Guid
    ''' <summary>
    ''' The listener's shared session dictionary. Disconnect removes this session from it while
    ''' locking the same object the listener locks when adding.
    ''' </summary>
    Private m_Pool As Dictionary(Of Guid, FtpSession)
    Private SessionThread As Thread
    Private m_Sck As Socket
    Private m_RMT_Sck As Socket
    ''' <summary>
    ''' A single 8192-byte buffer used for both directions. Every received or rewritten message is
    ''' placed here and RecvLen holds its length, so each rewrite sets RecvLen to the new length
    ''' before Array.Copy.
    ''' </summary>
    Private ByteBuff(8191) As Byte
    Private RecvLen As Integer
    ''' <summary>
    ''' Used as a deadline rather than a record. Before each wait it is set to now plus 30 seconds,
    ''' and the wait loops give up once Now passes it.
    ''' </summary>
    Private LastSendTime As Date
    Private UserID As String
    Private Password As String
    ''' <summary>
    ''' Credentials sent to the target server, filled in by LoadAccount; they are separate from the
    ''' client's own UserID and Password.
    ''' </summary>
    Private RMUserID As String
    Private RMPassword As String
    Private TargetEndPoint As IPEndPoint
    ''' <summary>
    ''' AccountFolder is the target-side root the client is confined to. CurrentDir holds the
    ''' target-side path of the client's current directory.
    ''' </summary>
    Private AccountFolder As String
    Private CurrentDir As String
    Private LoginCmd As String
    ''' <summary>
    ''' Each counter counts consecutive loop passes in which Poll reports the socket readable but
    ''' Available is 0. A second such pass in a row is taken to mean that peer has closed.
    ''' </summary>
    Private ClientPollCount As Integer
    Private ServerPollCount As Integer
    ''' <summary>
    ''' Holds the argument of the last CWD sent. It is applied to CurrentDir only when the target
    ''' answers 250, and it is cleared after every server reply.
    ''' </summary>
    Private PendingDir As String
    Private FileFilter As String
    Private FileFilterEnable As Boolean
    Private FileFilterList() As String
    Private MaxCount As Integer
    Private MaxCountPerIP As Integer
    ''' <summary>
    ''' Text published with the Disconnect event. Each exit path sets it before calling
    ''' BeginDisconnect.
    ''' </summary>
    Private CloseReason As String = "Unknown"
    Private Const FtpDvr As Integer = 1
    ''' <summary>
    ''' When set, Disconnect only closes that socket and skips Shutdown on it.
    ''' </summary>
    Private IsCloseLink As Boolean
    Private RMT_IsClose As Boolean
    ''' <summary>
    ''' Lets only the first Disconnect call do any work.
    ''' </summary>
    Private Disconnected As Boolean = False
    Private LoginOK As Boolean
    ''' <summary>
    ''' The 230 reply chosen at login, held until the target has accepted the account so the client
    ''' hears of success only afterwards.
    ''' </summary>
    Private SysNotice As Byte()
    ''' <summary>
    ''' Set by any pass that did work. The loop sleeps 100 ms only after a pass that left it False.
    ''' </summary>
    Private IsBusy As Boolean

    ''' <summary>
    ''' Only stores its arguments. The listener adds the session to the pool first and then calls
    ''' Start.
    ''' </summary>
    Public Sub New(ByVal _MyPool As Dictionary(Of Guid, FtpSession), ByVal _InSck As Socket, ByVal LinkID As Guid)
        m_Pool = _MyPool
        m_Sck = _InSck
        m_LinkID = LinkID
    End Sub

    ''' <summary>
    ''' Runs _SessionCore on a background thread at below-normal priority, one thread per
    ''' connection.
    ''' </summary>
    Public Sub Start()
        SessionThread = New Thread(AddressOf _SessionCore)
        SessionThread.IsBackground = True
        SessionThread.Priority = ThreadPriority.BelowNormal
        SessionThread.Start()
    End Sub

    ''' <summary>
    ''' Sets the reason first, because Disconnect publishes CloseReason as its first step.
    ''' </summary>
    Public Sub [Stop]()
        CloseReason = "FTP Shadow Service Closing / User Kill"
        Disconnect()
    End Sub

    ''' <summary>
    ''' Teardown runs in this order: publish the event, release the user count, remove the session
    ''' from the pool, abort the session thread, then close both sockets. It is reached from the
    ''' session through BeginDisconnect or from the listener through Stop.
    ''' </summary>
    Public Sub Disconnect()

        ' A later call, such as Stop after the session has already ended itself, returns here.
        If Disconnected = True Then Exit Sub
        Disconnected = True

        PublishEvent(EventClassEnum.Disconnect, CloseReason, m_LinkID)

        ' Only a session that passed the count checks was added through AddUser, so only such a
        ' session is removed.
        If LoginOK = True Then
            LoginOK = False
            ServiceHost._userServer.RemoveUser(m_LinkID)
        End If

        Try

            SyncLock m_Pool
                If m_Pool.ContainsKey(m_LinkID) Then
                    m_Pool.Remove(m_LinkID)
                End If
            End SyncLock

            ' Errors from aborting the thread are ignored so the sockets below still get closed.
            Try
                SessionThread.Abort()
            Catch ex As Exception

            End Try

            Try
                If m_Sck IsNot Nothing Then
                    ' A peer that is already marked closed gets Close without Shutdown.
                    If IsCloseLink = False Then
                        m_Sck.Shutdown(SocketShutdown.Both)
                    End If
                    m_Sck.Close()
                End If
            Catch ex As Exception

            Finally
                m_Sck = Nothing
            End Try

            Try
                If m_RMT_Sck IsNot Nothing Then
                    If RMT_IsClose = False Then
                        m_RMT_Sck.Shutdown(SocketShutdown.Both)
                    End If
                    m_RMT_Sck.Close()
                End If
            Catch ex As Exception

            Finally
                m_RMT_Sck = Nothing
            End Try

            ByteBuff = Nothing

        Catch ex As Exception

        Finally
            SessionThread = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Disconnect aborts SessionThread, so running it on the session thread itself would stop the
    ''' teardown at that Abort. A separate thread lets it finish closing the sockets, and callers
    ''' exit right after calling this.
    ''' </summary>
    Private Sub BeginDisconnect()

        If Disconnected = True Then
            Exit Sub
        End If
        Dim RestThr As Thread
        RestThr = New Thread(AddressOf Disconnect)
        RestThr.Start()
    End Sub

    ''' <summary>
    ''' Runs the whole session: welcome, USER and PASS checks, account load, count limits,
    ''' connecting and logging in to the target, CWD to the account folder, and then the relay loop
    ''' until either side closes. Each failure sets CloseReason and ends the session through
    ''' BeginDisconnect.
    ''' </summary>
    Private Sub _SessionCore()

        Dim ClientEndPoint As IPEndPoint
        Dim Verb As String
        Dim CmdLine As String
        Dim LowerCmd As String
        Dim BindIP As IPAddress
        Dim IsReadOnly As Boolean
        Dim MapDataPort As Boolean
        Dim NewPath As String
        Dim StoredPassword As String
        Dim ReplyParts As String()
        Dim PwdBuff As Byte()
        Dim PasvEP As IPEndPoint
        Dim PasvReply As String
        Dim EndPos As Integer
        Dim StartPos As Integer
        Dim PasvBuff As Byte()
        Dim PortEP As IPEndPoint
        Dim ClientEP As IPEndPoint
        Dim PortBuff As Byte()
        Dim PathBuff As Byte()
        Dim FileName As String
        Dim CmdBuff As Byte()
        Dim ModeAndPath As String()

        Try
            ClientEndPoint = CType(m_Sck.RemoteEndPoint, IPEndPoint)

            PublishEvent(EventClassEnum.Connect, "FTP Command Port: " + ClientEndPoint.ToString, m_LinkID)

            m_Sck.Send(Broadcaster.Welcome, SocketFlags.None)
            ' The client gets 30 seconds to send USER, and the loop below checks every 200 ms.
            LastSendTime = Now.AddSeconds(30)

            ' USER
            Do While m_Sck.Available = 0
                Thread.Sleep(200)
                If LastSendTime < Now Then
                    CloseReason = "Timeout"
                    BeginDisconnect()
                    Exit Sub
                End If
            Loop

            RecvLen = ReceiveCommand()
            ' The last two bytes, taken as CRLF, are cut off before decoding.
            LoginCmd = Encoding.Default.GetString(ByteBuff, 0, RecvLen - 2)

            ' Any first command other than USER ends the session without a reply.
            If Left(LCase(LoginCmd), 4) <> "user" Then
                CloseReason = "Client Command Error."
                PublishEvent(EventClassEnum.Login_Failed, "Client Command Error.", m_LinkID)
                BeginDisconnect()
                Exit Sub
            End If

            ' Mid from position 6 skips "USER ", so "USER bob" gives "bob".
            UserID = Mid(LoginCmd, 6)

            ' An empty result is handled as an unknown user: the client gets 530 and the session
            ' closes.
            StoredPassword = StoreFactory.Store.GetPasswordHash(UserID)
            If StoredPassword = "" Then
                m_Sck.Send(Broadcaster.LoginFailed, SocketFlags.None)
                CloseReason = "User not found. User:" + UserID
                BeginDisconnect()
                Exit Sub
            End If

            ' A stored value starting with "=" marks an account that never asks for PASS; the
            ' notice form of 230 is kept for later.
            If StoredPassword.StartsWith("=") Then
                SysNotice = Broadcaster.LoginOKNotice
            Else
                m_Sck.Send(IIf(ServerOptions.PasswordEncrypted, Broadcaster.NeedPasswordEncrypted, Broadcaster.NeedPassword), SocketFlags.None)
                LastSendTime = Now.AddSeconds(30)

                ' PASS
                Do While m_Sck.Available = 0
                    Thread.Sleep(200)
                    If LastSendTime < Now Then
                        CloseReason = "Timeout"
                        BeginDisconnect()
                        Exit Sub
                    End If
                Loop

                RecvLen = ReceiveCommand()
                LoginCmd = Encoding.Default.GetString(ByteBuff, 0, RecvLen - 2)

                If Left(LCase(LoginCmd), 4) <> "pass" Then
                    m_Sck.Send(Broadcaster.LoginFailed, SocketFlags.None)
                    BeginDisconnect()
                    Exit Sub
                End If

                ' Mid from position 6 skips "PASS ".
                Password = Mid(LoginCmd, 6)

                ' With encryption on, the hash of the password sent is compared with the stored
                ' value; otherwise the plain text is compared. A mismatch is recorded with
                ' IpBlocker against the client's address.
                If IIf(ServerOptions.PasswordEncrypted, StoreFactory.Store.HashPassword(Password) <> StoredPassword, Password <> StoredPassword) Then
                    IpBlocker.RecordPasswordTry(ClientEndPoint.Address)
                    CloseReason = "Login Failed"
                    PublishEvent(EventClassEnum.Login_Failed, "UserID:" + UserID + "; WrongPassword", m_LinkID)
                    m_Sck.Send(Broadcaster.LoginFailed, SocketFlags.None)
                    BeginDisconnect()
                    Exit Sub
                End If

                SysNotice = Broadcaster.LoginOK
            End If

            ' LoadAccount fills the ByRef fields: the target endpoint and credentials, the home
            ' folder, the filter, the read-only flag, data mapping, the limits and the bind
            ' address.
            If Not StoreFactory.Store.LoadAccount(UserID, TargetEndPoint, RMUserID, RMPassword, AccountFolder, FileFilter, IsReadOnly, MapDataPort, MaxCount, MaxCountPerIP, BindIP) Then
                CloseReason = "Cannot read info from database."
                PublishEvent(EventClassEnum.Login_Failed, "Cannot read info from database. UserID:" + UserID, m_LinkID)
                m_Sck.Send(Broadcaster.ServiceError, SocketFlags.None)
                BeginDisconnect()
                Exit Sub
            End If

            ' FileFilter is a ";"-separated list of name endings, for example ".exe;.bat" gives
            ' {".exe", ".bat"}. It is lowercased to match the lowercased command line in the
            ' upload check.
            If FileFilter <> "" Then
                FileFilterEnable = True
                FileFilterList = FileFilter.ToLower.Split(";"c)
            Else
                FileFilterEnable = False
            End If

            ' A value of zero or less means no limit. The count is taken before this session is
            ' added, so with MaxCount 2 and two sessions already open, the third one is refused.
            ' Each refusal is recorded with IpBlocker and delayed one second.
            If MaxCount > 0 Then
                If ServiceHost._userServer.GetCount(UserID) >= MaxCount Then
                    IpBlocker.RecordLinkTry(ClientEndPoint.Address)
                    Thread.Sleep(1000)
                    CloseReason = "MaxCount reached."
                    PublishEvent(EventClassEnum.Login_Limited, "MaxCount reached. UserID:" + UserID, m_LinkID)
                    m_Sck.Send(Broadcaster.MaxCountReached, SocketFlags.None)
                    BeginDisconnect()
                    Exit Sub
                End If
            End If

            ' The same check applies to sessions of this user from the same address.
            If MaxCountPerIP > 0 Then
                If ServiceHost._userServer.GetCountPerIP(UserID, ClientEndPoint.Address) >= MaxCountPerIP Then
                    IpBlocker.RecordLinkTry(ClientEndPoint.Address)
                    Thread.Sleep(1000)
                    CloseReason = "MaxCountPerIP reached."
                    PublishEvent(EventClassEnum.Login_Limited, "MaxCountPerIP reached. UserID:" + UserID + "; IP:" + ClientEndPoint.Address.ToString, m_LinkID)
                    m_Sck.Send(Broadcaster.MaxCountPerIPReached, SocketFlags.None)
                    BeginDisconnect()
                    Exit Sub
                End If
            End If

            PublishEvent(EventClassEnum.Login, "UserID:" + UserID, m_LinkID)
            ' From this point on, Disconnect releases the count through RemoveUser.
            ServiceHost._userServer.AddUser(m_LinkID, UserID, ClientEndPoint.Address)
            LoginOK = True

            Try
                m_RMT_Sck = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                ' Port 0 lets the system choose the local port on BindIP; the socket is IPv4 only.
                m_RMT_Sck.Bind(New IPEndPoint(BindIP, 0))
                m_RMT_Sck.Connect(TargetEndPoint)
            Catch ex As Exception
                CloseReason = "Cannot connect to the target server."
                PublishEvent(EventClassEnum.RemoteConnect_Failed, "Cannot connect to the target server. Server:" + SettingExchange.ServiceIP, m_LinkID)
                BeginDisconnect()
                Exit Sub
            End Try

            LastSendTime = Now.AddSeconds(30)

            ' Target server welcome
            Do While m_RMT_Sck.Available = 0
                Thread.Sleep(200)
                If LastSendTime < Now Then
                    CloseReason = "Timeout"
                    BeginDisconnect()
                    Exit Sub
                End If
            Loop

            ' Reads at most 8192 bytes, the size of the buffer, from whatever has arrived.
            RecvLen = m_RMT_Sck.Receive(ByteBuff, Math.Min(8192, m_RMT_Sck.Available), SocketFlags.None)

            If RecvLen > 2 Then
                ' The bytes 50, 50, 48 are ASCII "220". A greeting of three bytes or fewer skips
                ' this check. Any other code is passed to the client unchanged before the session
                ' closes.
                If Not (ByteBuff(0) = 50 And ByteBuff(1) = 50 And ByteBuff(2) = 48) Then
                    CloseReason = "Target server response error."
                    PublishEvent(EventClassEnum.RemoteConnect_Failed, "Target server response error. Server:" + SettingExchange.ServiceIP, m_LinkID)
                    m_Sck.Send(ByteBuff, RecvLen, SocketFlags.None)
                    Thread.Sleep(200)
                    BeginDisconnect()
                    Exit Sub
                End If
            End If

            Thread.Sleep(200)

            Do While m_RMT_Sck.Available > 0
                m_RMT_Sck.Receive(ByteBuff, Math.Min(8192, m_RMT_Sck.Available), SocketFlags.None)
                Thread.Sleep(200)
            Loop

            m_RMT_Sck.Send(Encoding.Default.GetBytes("USER " + RMUserID.ToString + vbCrLf))
            LastSendTime = Now.AddSeconds(30)

            Do While m_RMT_Sck.Available = 0
                Thread.Sleep(200)
                If LastSendTime < Now Then
                    CloseReason = "Timeout"
                    BeginDisconnect()
                    Exit Sub
                End If
            Loop

            RecvLen = m_RMT_Sck.Receive(ByteBuff, Math.Min(8192, m_RMT_Sck.Available), SocketFlags.None)

            ' A 331 leads to sending PASS. The ElseIf also accepts a direct 230 after USER, and
            ' any other reply fails the login.
            If RecvLen > 2 AndAlso ByteBuff(0) = 51 AndAlso ByteBuff(1) = 51 AndAlso ByteBuff(2) = 49 Then

                m_RMT_Sck.Send(Encoding.Default.GetBytes("PASS " + RMPassword.ToString + vbCrLf))
                LastSendTime = Now.AddSeconds(30)

                Do While m_RMT_Sck.Available = 0
                    Thread.Sleep(200)
                    If LastSendTime < Now Then
                        CloseReason = "Timeout"
                        BeginDisconnect()
                        Exit Sub
                    End If
                Loop

                RecvLen = m_RMT_Sck.Receive(ByteBuff, Math.Min(8192, m_RMT_Sck.Available), SocketFlags.None)

                ' After PASS only 230 counts as success.
                If Not (RecvLen > 2 AndAlso ByteBuff(0) = 50 AndAlso ByteBuff(1) = 51 AndAlso ByteBuff(2) = 48) Then
                    CloseReason = "Target server login failed."
                    PublishEvent(EventClassEnum.RemoteLogin_Failed, "Target server login failed. Server:" + SettingExchange.ServiceIP, m_LinkID)
                    m_Sck.Send(Broadcaster.LoginFailed, SocketFlags.None)
                    Thread.Sleep(200)
                    BeginDisconnect()
                    Exit Sub
                End If

            ElseIf Not (RecvLen > 2 AndAlso ByteBuff(0) = 50 AndAlso ByteBuff(1) = 51 AndAlso ByteBuff(2) = 48) Then
                CloseReason = "Target server login failed."
                PublishEvent(EventClassEnum.RemoteLogin_Failed, "Target server login failed. Server:" + SettingExchange.ServiceIP, m_LinkID)
                m_Sck.Send(Broadcaster.LoginFailed, SocketFlags.None)
                Thread.Sleep(200)
                BeginDisconnect()
                Exit Sub
            End If

            PublishEvent(EventClassEnum.RemoteLogin, "Target server login OK. Server:" + SettingExchange.ServiceIP + "; UserID:" + RMUserID, m_LinkID)
            Thread.Sleep(200)

            ' Lines the target sends after login are forwarded to the client before the proxy's
            ' own 230.
            Do While m_RMT_Sck.Available > 0
                RecvLen = m_RMT_Sck.Receive(ByteBuff, Math.Min(8192, m_RMT_Sck.Available), SocketFlags.None)
                m_Sck.Send(ByteBuff, RecvLen, SocketFlags.None)
                Thread.Sleep(200)
            Loop

            ' The client sees 230 only now. The target is then moved into the account folder
            ' before any client command is relayed.
            m_Sck.Send(SysNotice, SocketFlags.None)
            m_RMT_Sck.Send(Encoding.Default.GetBytes("CWD " + AccountFolder + vbCrLf), SocketFlags.None)
            LastSendTime = Now.AddSeconds(30)

            Do While m_RMT_Sck.Available = 0
                Thread.Sleep(200)
                If LastSendTime < Now Then
                    CloseReason = "Timeout"
                    BeginDisconnect()
                    Exit Sub
                End If
            Loop

            RecvLen = m_RMT_Sck.Receive(ByteBuff, Math.Min(8192, m_RMT_Sck.Available), SocketFlags.None)

            ' Any reply other than 250 to the home CWD ends the session with 421.
            If Not (RecvLen > 2 AndAlso ByteBuff(0) = 50 AndAlso ByteBuff(1) = 53 AndAlso ByteBuff(2) = 48) Then
                m_Sck.Send(Broadcaster.ServiceError, SocketFlags.None)
                Thread.Sleep(200)
                CloseReason = "Target server response error."
                BeginDisconnect()
                Exit Sub
            End If
            CurrentDir = AccountFolder

            ' Each pass handles at most one read from the target and one client command line, then
            ' sleeps 100 ms if neither side had anything.
            Do

                ' Target server side
                If m_RMT_Sck.Available <> 0 Then

                    ServerPollCount = 0
                    IsBusy = True

                    ' One read may hold several replies, but the checks below look only at the
                    ' first three bytes.
                    RecvLen = m_RMT_Sck.Receive(ByteBuff, Math.Min(8192, m_RMT_Sck.Available), SocketFlags.None)

                    ' A 250 completes a pending CWD by resolving its path, with "/" appended,
                    ' against CurrentDir. Every 250 is then replaced by the fixed text, so the
                    ' target's own 250 line is not forwarded.
                    If RecvLen > 2 AndAlso ByteBuff(0) = 50 AndAlso ByteBuff(1) = 53 AndAlso ByteBuff(2) = 48 Then
                        If PendingDir <> "" Then
                            CurrentDir = PathUtils.ResolveUserPath(PendingDir & "/", AccountFolder, CurrentDir)
                        End If
                        RecvLen = Broadcaster.CwdOK.Length
                        Array.Copy(Broadcaster.CwdOK, ByteBuff, RecvLen)
                    End If

                    ' Cleared after any server reply, so a CWD answered with an error leaves
                    ' CurrentDir unchanged.
                    PendingDir = ""

                    ' For a 257, the path between the first pair of quotes becomes CurrentDir and
                    ' is shortened by GetPathSuffix using the length of AccountFolder. A result of
                    ' "*" sends the target back to AccountFolder and tells the client "/".
                    If RecvLen > 2 AndAlso ByteBuff(0) = 50 AndAlso ByteBuff(1) = 53 AndAlso ByteBuff(2) = 55 Then

                        ReplyParts = Encoding.Default.GetString(ByteBuff, 0, RecvLen - 2).Split(""""c)
                        CurrentDir = ReplyParts(1)
                        ReplyParts(1) = PathUtils.GetPathSuffix(ReplyParts(1), AccountFolder.Length)

                        If ReplyParts(1) = "*" Then

                            m_RMT_Sck.Send(Encoding.Default.GetBytes("CWD " + AccountFolder + vbCrLf), SocketFlags.None)
                            LastSendTime = Now.AddSeconds(30)

                            Do While m_RMT_Sck.Available = 0
                                Thread.Sleep(200)
                                If LastSendTime < Now Then
                                    CloseReason = "Timeout"
                                    BeginDisconnect()
                                    Exit Sub
                                End If
                            Loop

                            RecvLen = m_RMT_Sck.Receive(ByteBuff, Math.Min(8192, m_RMT_Sck.Available), SocketFlags.None)

                            If Not (RecvLen > 2 AndAlso ByteBuff(0) = 50 AndAlso ByteBuff(1) = 53 AndAlso ByteBuff(2) = 48) Then
                                m_Sck.Send(Broadcaster.ServiceError, SocketFlags.None)
                                Thread.Sleep(200)
                                CloseReason = "Target server response error."
                                BeginDisconnect()
                                Exit Sub
                            End If

                            CurrentDir = AccountFolder
                            RecvLen = Broadcaster.PwdRoot.Length
                            Array.Copy(Broadcaster.PwdRoot, ByteBuff, RecvLen)

                        Else
                            ' Rebuilds the reply with only the quoted path replaced, keeping the
                            ' text before and after the quotes; only the first three parts are
                            ' used.
                            PwdBuff = Encoding.Default.GetBytes(ReplyParts(0) + """" + ReplyParts(1) + """" + ReplyParts(2) + vbCrLf)
                            RecvLen = PwdBuff.Length
                            Array.Copy(PwdBuff, ByteBuff, RecvLen)
                            PwdBuff = Nothing
                        End If

                        ReplyParts = Nothing

                    End If

                    ' A 550 and a 553 (ASCII "550" and "553") are replaced by fixed texts, so the
                    ' target's wording, which may name its paths, is not forwarded.
                    If RecvLen > 2 AndAlso ByteBuff(0) = 53 AndAlso ByteBuff(1) = 53 AndAlso ByteBuff(2) = 48 Then
                        RecvLen = Broadcaster.FileUnavailable.Length
                        Array.Copy(Broadcaster.FileUnavailable, ByteBuff, RecvLen)
                    End If

                    If RecvLen > 2 AndAlso ByteBuff(0) = 53 AndAlso ByteBuff(1) = 53 AndAlso ByteBuff(2) = 51 Then
                        RecvLen = Broadcaster.FileNameNotAllowed.Length
                        Array.Copy(Broadcaster.FileNameNotAllowed, ByteBuff, RecvLen)
                    End If

                    ' Only with MapDataPort set are data connections routed through the proxy;
                    ' otherwise PASV and PORT pass through unchanged.
                    If MapDataPort = True Then
                        If RecvLen > 2 AndAlso ByteBuff(0) = 50 AndAlso ByteBuff(1) = 50 AndAlso ByteBuff(2) = 55 Then

                            '"Entering Passive Mode"
                            PasvReply = Encoding.Default.GetString(ByteBuff, 0, RecvLen)
                            ' The text inside the parentheses is the target's passive endpoint. It
                            ' is parsed by IpEndPointHelper together with the target's remote
                            ' endpoint.
                            StartPos = PasvReply.IndexOf("(") + 1
                            EndPos = PasvReply.IndexOf(")", StartPos)

                            ' A previous data link is stopped before a new one replaces it.
                            If DataLink IsNot Nothing Then
                                DataLink.Stop()
                            End If

                            DataLink = New PassiveListener
                            ' Start returns the local endpoint the client will connect to, and
                            ' Connect links that listener to the target's passive port. The 227
                            ' sent to the client carries the proxy's endpoint instead of the
                            ' target's.
                            PasvEP = DataLink.Start()

                            If DataLink.Connect(IpEndPointHelper.ParseEndPoint(PasvReply.Substring(StartPos, EndPos - StartPos), CType(m_RMT_Sck.RemoteEndPoint, IPEndPoint)), CType(m_RMT_Sck.LocalEndPoint, IPEndPoint)) Then
                                CmdLine = "227 Entering Passive Mode (" + IpEndPointHelper.FormatEndPoint(PasvEP, SettingExchange.ServiceIP, CType(m_Sck.LocalEndPoint, IPEndPoint)) + ")." + vbCrLf
                                PasvBuff = Encoding.Default.GetBytes(CmdLine)
                                RecvLen = PasvBuff.Length
                                Array.Copy(PasvBuff, ByteBuff, RecvLen)
                                PasvBuff = Nothing
                            Else
                                DataLink.Stop()
                                DataLink = Nothing
                                m_Sck.Send(Broadcaster.DataLinkFailed, Broadcaster.DataLinkFailed.Length, SocketFlags.None)
                                ' Skips the forward below, so the client gets 425 in place of the
                                ' target's 227.
                                GoTo NextLoop
                            End If

                        End If
                    End If

                    ' Forwards the reply, whether rewritten or not.
                    m_Sck.Send(ByteBuff, RecvLen, SocketFlags.None)

                ElseIf m_RMT_Sck.Poll(10, SelectMode.SelectRead) = True Then

                    ' The first readable-but-empty poll only counts; a second one in a row ends
                    ' the session with the target side marked closed.
                    IsBusy = True
                    If ServerPollCount >= 1 Then
                        RMT_IsClose = True
                        CloseReason = "Server side link closed."
                        BeginDisconnect()
                        Exit Sub
                    End If
                    ServerPollCount += 1

                Else
                    ServerPollCount = 0
                End If

                ' Client side
                If m_Sck.Available = 0 Then

                    ' The same two-pass rule is applied to the client socket.
                    If m_Sck.Poll(10, SelectMode.SelectRead) = True Then
                        IsBusy = True
                        If ClientPollCount >= 1 Then
                            IsCloseLink = True
                            CloseReason = "Client side link closed."
                            BeginDisconnect()
                            Exit Sub
                        End If
                        ClientPollCount += 1
                    Else
                        ClientPollCount = 0
                    End If

                Else

                    ClientPollCount = 0
                    IsBusy = True

                    ' Reads exactly one command line; any further lines stay in the socket for the
                    ' next passes.
                    RecvLen = ReceiveCommand()
                    CmdLine = Encoding.Default.GetString(ByteBuff, 0, RecvLen - 2)
                    LowerCmd = LCase(CmdLine)

                    ' These commands are answered by the proxy and never forwarded: SITE PSWD,
                    ' REIN, ACCT, SMNT, NLST and STAT -l, plus SITE IP when data ports are mapped.
                    If Left(LowerCmd, 9) = "site pswd" Then
                        m_Sck.Send(Broadcaster.SitePswdReply, SocketFlags.None)

                    ElseIf Left(LowerCmd, 4) = "rein" Then
                        m_Sck.Send(Broadcaster.CommandNotAllowed, SocketFlags.None)

                    ElseIf Left(LowerCmd, 4) = "acct" Then
                        m_Sck.Send(Broadcaster.CommandNotAllowed, SocketFlags.None)

                    ElseIf Left(LowerCmd, 4) = "smnt" Then
                        m_Sck.Send(Broadcaster.CommandNotAllowed, SocketFlags.None)

                    ElseIf Left(LowerCmd, 4) = "nlst" Then
                        m_Sck.Send(Broadcaster.CommandNotAllowed, SocketFlags.None)

                    ElseIf Left(LowerCmd, 7) = "stat -l" Then
                        m_Sck.Send(Broadcaster.CommandNotAllowed, SocketFlags.None)

                    ElseIf MapDataPort = True AndAlso Left(LowerCmd, 7) = "site ip" Then
                        m_Sck.Send(Broadcaster.CommandNotAllowed, SocketFlags.None)

                    ElseIf LowerCmd = "quit" OrElse LowerCmd = "abor" Then
                        ' QUIT and ABOR are both forwarded and then end the session. Both links
                        ' are marked closed, so Disconnect only closes them.
                        m_RMT_Sck.Send(ByteBuff, RecvLen, SocketFlags.None)
                        CloseReason = "User Quit"
                        IsCloseLink = True
                        RMT_IsClose = True
                        BeginDisconnect()
                        Exit Sub

                    Else

                        ' Takes the first four characters, lowercased and trimmed, so "CWD docs"
                        ' gives "cwd" and "MKD x" gives "mkd".
                        Verb = Trim(Left(LowerCmd, 4))
                        ' XCWD, XMKD and XRMD are mapped as CWD, MKD and RMD, and CDUP and XCUP as CWD .., so
                        ' they cannot leave the home path either.
                        If Verb = "xcwd" OrElse Verb = "xmkd" OrElse Verb = "xrmd" Then CmdLine = Mid(CmdLine, 2) : Verb = Mid(Verb, 2)
                        If Verb = "cdup" OrElse Verb = "xcup" Then CmdLine = "CWD .." : Verb = "cwd"

                        If Verb = "cwd" Then
                            ' Mid from position 5 skips "CWD ", so "CWD docs" stores "docs" until
                            ' the target answers 250.
                            PendingDir = Mid(CmdLine, 5)
                        End If

                        If MapDataPort = True AndAlso Verb = "port" Then

                            ' Mid from position 6 skips "PORT ". The address is parsed together
                            ' with the client's remote endpoint.
                            ClientEP = IpEndPointHelper.ParseEndPoint(Mid(CmdLine, 6), CType(m_Sck.RemoteEndPoint, IPEndPoint))

                            If DataLink IsNot Nothing Then
                                DataLink.Stop()
                            End If

                            DataLink = New PassiveListener
                            ' The proxy listens on PortEP and DataLink connects to the client's
                            ' port. The target is then sent a PORT naming the proxy's endpoint in
                            ' place of the client's.
                            PortEP = DataLink.Start()

                            If Not DataLink.Connect(ClientEP, CType(m_RMT_Sck.LocalEndPoint, IPEndPoint)) Then
                                DataLink.Stop()
                                DataLink = Nothing
                                m_Sck.Send(Broadcaster.DataLinkFailed, Broadcaster.DataLinkFailed.Length, SocketFlags.None)
                                GoTo NextLoop
                            End If

                            CmdLine = "PORT " + IpEndPointHelper.FormatEndPoint(PortEP, SettingExchange.ServiceIP, CType(m_Sck.LocalEndPoint, IPEndPoint)) + vbCrLf
                            PortBuff = Encoding.Default.GetBytes(CmdLine)
                            RecvLen = PortBuff.Length
                            Array.Copy(PortBuff, ByteBuff, RecvLen)
                            PortBuff = Nothing

                        End If

                        ' Covers commands whose argument is a directory path. LIST, MLSD, MLST and
                        ' STAT are handled only when they carry an argument, that is, when the
                        ' line is longer than five characters.
                        If Verb = "cwd" OrElse Verb = "rmd" OrElse Verb = "mkd" OrElse ((Verb = "list" OrElse Verb = "mlsd" OrElse Verb = "mlst") AndAlso CmdLine.Length > 5) OrElse (Verb = "stat" AndAlso CmdLine.Length > 5) Then

                            If IsReadOnly = True AndAlso (Verb = "rmd" OrElse Verb = "mkd") Then
                                m_Sck.Send(Broadcaster.PermissionDenied, Broadcaster.PermissionDenied.Length, SocketFlags.None)
                                GoTo NextLoop
                            End If

                            ' Mid from position 5 takes what follows a three- or four-letter verb.
                            ' A result of "*" from ResolveUserPath ends the session instead of
                            ' forwarding the command.
                            NewPath = PathUtils.ResolveUserPath(Mid(CmdLine, 5), AccountFolder, CurrentDir)
                            If NewPath = "*" Then
                                CloseReason = "Directory converting error."
                                BeginDisconnect()
                                Exit Sub
                            End If

                            ' The command is rebuilt from the lowercase verb and the resolved
                            ' path.
                            CmdLine = Verb + " " + NewPath + vbCrLf
                            PathBuff = Encoding.Default.GetBytes(CmdLine)
                            RecvLen = PathBuff.Length
                            Array.Copy(PathBuff, ByteBuff, RecvLen)
                            PathBuff = Nothing

                        End If

                        ' Upload and rename-target commands are checked here only when a filter is
                        ' set; read-only accounts are also refused further down.
                        If Verb = "stor" OrElse Verb = "rnto" OrElse Verb = "stou" OrElse Verb = "appe" Then

                            If FileFilterEnable = True Then

                                If IsReadOnly = True Then
                                    m_Sck.Send(Broadcaster.PermissionDenied, Broadcaster.PermissionDenied.Length, SocketFlags.None)
                                    GoTo NextLoop
                                End If

                                ' Quotes are removed and trailing spaces trimmed, so "STOR
                                ' 'Setup.EXE'" matches the entry ".exe".
                                FileName = RTrim(CmdLine.ToLower.Replace("""", "").Replace("'", ""))

                                For Each FileExt As String In FileFilterList
                                    ' Empty entries, such as one left by a trailing ";", are
                                    ' skipped, because every name ends with an empty string.
                                    If FileExt <> "" AndAlso FileName.EndsWith(FileExt) Then
                                        m_Sck.Send(Broadcaster.FileTypeDenied, Broadcaster.FileTypeDenied.Length, SocketFlags.None)
                                        GoTo NextLoop
                                    End If
                                Next

                            End If

                        End If

                        If Verb = "site" AndAlso Left(LowerCmd, 11) = "site chmod " Then

                            If IsReadOnly = True Then
                                m_Sck.Send(Broadcaster.PermissionDenied, Broadcaster.PermissionDenied.Length, SocketFlags.None)
                                GoTo NextLoop
                            End If

                            ' SITE CHMOD mode path
                            ModeAndPath = Split(Trim(Mid(CmdLine, 12)) & " ", " ", 2)
                            ' Appending a space before splitting into at most two parts keeps
                            ' ModeAndPath(1) present even with no path, so "755 a.txt" gives
                            ' {"755", "a.txt "} and "755" gives {"755", ""}.
                            NewPath = PathUtils.ResolveUserPath(ModeAndPath(1), AccountFolder, CurrentDir)
                            If NewPath = "*" Then
                                CloseReason = "Directory converting error."
                                BeginDisconnect()
                                Exit Sub
                            End If

                            CmdLine = "SITE CHMOD " + ModeAndPath(0) + " " + NewPath + vbCrLf
                            CmdBuff = Encoding.Default.GetBytes(CmdLine)
                            RecvLen = CmdBuff.Length
                            Array.Copy(CmdBuff, ByteBuff, RecvLen)
                            CmdBuff = Nothing

                        End If

                        ' Commands that name a file take their path from position 6, after a
                        ' four-letter verb and a space. For read-only accounts, the commands that
                        ' change files are refused, while RETR, XCRC, SIZE and MDTM still pass.
                        If Verb = "retr" OrElse Verb = "appe" OrElse Verb = "dele" OrElse Verb = "stor" OrElse Verb = "stou" OrElse Verb = "rnfr" OrElse Verb = "rnto" OrElse Verb = "xcrc" OrElse Verb = "size" OrElse Verb = "mdtm" Then

                            If IsReadOnly = True AndAlso (Verb = "dele" OrElse Verb = "stor" OrElse Verb = "stou" OrElse Verb = "rnfr" OrElse Verb = "rnto" OrElse Verb = "appe") Then
                                m_Sck.Send(Broadcaster.PermissionDenied, Broadcaster.PermissionDenied.Length, SocketFlags.None)
                                GoTo NextLoop
                            End If

                            NewPath = PathUtils.ResolveUserPath(Mid(CmdLine, 6), AccountFolder, CurrentDir)
                            If NewPath = "*" Then
                                CloseReason = "Directory converting error."
                                BeginDisconnect()
                                Exit Sub
                            End If

                            CmdLine = Verb + " " + NewPath + vbCrLf
                            CmdBuff = Encoding.Default.GetBytes(CmdLine)
                            RecvLen = CmdBuff.Length
                            Array.Copy(CmdBuff, ByteBuff, RecvLen)
                            CmdBuff = Nothing

                        End If

                        ' Anything not answered or refused above reaches the target, either
                        ' rewritten or as received.
                        m_RMT_Sck.Send(ByteBuff, RecvLen, SocketFlags.None)

                    End If

                End If

' Refused or locally answered commands jump here, so nothing from them reaches the target.
NextLoop:
                If IsBusy = True Then
                    IsBusy = False
                Else
                    Thread.Sleep(100)
                End If

            Loop

        Catch ex As Exception
            ' Any exception ends the session. Finally stops a data link still open on every exit
            ' path.
            BeginDisconnect()
        Finally
            If DataLink IsNot Nothing Then
                DataLink.Stop()
                DataLink = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Receives the client's first waiting command line into ByteBuff and returns its length; the
    ''' lines after it stay for the next call.
    ''' </summary>
    Private Function ReceiveCommand() As Integer
        ' Peeks at up to 8192 waiting bytes, finds the first LF, and then reads only up to and
        ' including it. For example, with "PWD\r\nLIST\r\n" waiting it returns 5 and leaves "LIST"
        ' queued; with no LF it reads everything that was peeked.
        Dim Length As Integer = m_Sck.Receive(ByteBuff, Math.Min(8192, m_Sck.Available), SocketFlags.Peek)
        Dim LineEnd As Integer = Array.IndexOf(ByteBuff, CByte(10), 0, Length)
        Return m_Sck.Receive(ByteBuff, If(LineEnd < 0, Length, LineEnd + 1), SocketFlags.None)
    End Function

    ''' <summary>
    ''' Clearing DataLink makes the next PASV reply or PORT command create a fresh one.
    ''' </summary>
    Private Sub DataLink_Closed() Handles DataLink.Closed
        DataLink = Nothing
    End Sub

    Private Sub DataLink_Failed() Handles DataLink.Failed
        DataLink.Stop()
        DataLink = Nothing
    End Sub

End Class
