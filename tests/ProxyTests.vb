Imports System.IO
Imports System.Text
Imports MainService

''' <summary>
''' The proxy's jobs as an FTP client uses them, against a real target FTP server.
''' </summary>
Public Class ProxyTests
    ''' <summary>
    ''' The account's path "/home" must show to the client as "/" once logged in, so the path on the
    ''' target stays hidden.
    ''' </summary>
    <Fact>
    Public Sub PasswordLoginReachesTheTargetAtTheHomePath()
        Using Service As New ProxyService
            Directory.CreateDirectory(Path.Combine(Service.Target.Root, "home"))
            Service.AddUser("alice", "pw", "/home")
            Using Client As FtpClient = Service.Connect()
                Assert.StartsWith("331", Client.Send("USER alice"))
                Assert.StartsWith("230", Client.Send("PASS pw"))
                Assert.StartsWith("257 ""/""", Client.Send("PWD"))
            End Using
            ' A RemoteLogin event must be recorded for the successful login.
            Assert.True(Service.HasEvent("RemoteLogin"))
        End Using
    End Sub

    ''' <summary>
    ''' A wrong password, an unknown user and a disabled user all get 530 and a closed connection;
    ''' unknown and disabled users are refused at USER already, before any password is asked.
    ''' </summary>
    <Fact>
    Public Sub WrongPasswordUnknownAndDisabledUsersAreRefused()
        Using Service As New ProxyService
            Service.AddUser("alice", "pw")
            ' Enabled:=False stores the account disabled, and it must then behave exactly like a
            ' name that does not exist.
            Service.AddUser("off", "pw", Enabled:=False)
            Using Client As FtpClient = Service.Connect()
                Client.Send("USER alice")
                Assert.StartsWith("530", Client.Send("PASS wrong"))
                Assert.True(Client.IsClosed())
            End Using
            For Each Name As String In {"nobody", "off"}
                Using Client As FtpClient = Service.Connect()
                    Assert.StartsWith("530", Client.Send("USER " & Name))
                    Assert.True(Client.IsClosed())
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A Nothing password makes the account need none: USER alone gets 230, with no PASS step.
    ''' </summary>
    <Fact>
    Public Sub AnonymousAccountNeedsNoPassword()
        Using Service As New ProxyService
            Service.AddUser("guest", Nothing)
            Using Client As FtpClient = Service.Connect()
                Assert.StartsWith("230", Client.Send("USER guest"))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Every path the client sends is taken relative to the home path, so "/" is the home folder,
    ''' and ".." may climb only as far as it.
    ''' </summary>
    <Fact>
    Public Sub PathsStayUnderTheHomePath()
        Using Service As New ProxyService
            Dim Home As String = Path.Combine(Service.Target.Root, "home")
            Directory.CreateDirectory(Path.Combine(Home, "sub"))
            File.WriteAllText(Path.Combine(Service.Target.Root, "outside.txt"), "outside")
            File.WriteAllText(Path.Combine(Home, "inside.txt"), "inside")
            Service.AddUser("alice", "pw", "/home")
            Using Client As FtpClient = Service.Login("alice", "pw")
                Assert.StartsWith("250", Client.Send("CWD sub"))
                Assert.StartsWith("257 ""/sub""", Client.Send("PWD"))
                Assert.StartsWith("250", Client.Send("CDUP"))
                Assert.StartsWith("257 ""/""", Client.Send("PWD"))
                Assert.StartsWith("250", Client.Send("CWD sub"))
                Assert.StartsWith("250", Client.Send("CWD .."))
                Assert.StartsWith("250", Client.Send("CWD /sub"))
                ' From "/sub", "../sub" goes up to the home folder and back into sub, so PWD shows
                ' "/sub" again.
                Assert.StartsWith("250", Client.Send("CWD ../sub"))
                Assert.StartsWith("257 ""/sub""", Client.Send("PWD"))
                ' An absolute path from the client lands under home on the target's disk, as
                ' Directory.Exists on the home folder shows.
                Assert.StartsWith("257", Client.Send("MKD /made"))
                Assert.True(Directory.Exists(Path.Combine(Home, "made")))
                Assert.StartsWith("250", Client.Send("RMD /made"))
                Assert.False(Directory.Exists(Path.Combine(Home, "made")))
                Dim Replies As New List(Of String)
                ' "/inside.txt" must read the file in the home folder, not one at the target's
                ' root.
                Assert.Equal("inside", Encoding.ASCII.GetString(Client.Transfer("RETR /inside.txt", False, Replies)))
                Client.Transfer("STOR /stored.txt", False, Replies, Encoding.ASCII.GetBytes("stored"))
                Assert.Equal("stored", File.ReadAllText(Path.Combine(Home, "stored.txt")))
                Assert.Contains("stored.txt", Encoding.ASCII.GetString(Client.Transfer("LIST /", False, Replies)))
                Assert.StartsWith("250", Client.Send("DELE /stored.txt"))
                Assert.False(File.Exists(Path.Combine(Home, "stored.txt")))
                ' SITE CHMOD with a path inside home is passed on and gets 200, so only paths
                ' leaving home are stopped.
                Assert.StartsWith("200", Client.Send("SITE CHMOD 644 /inside.txt"))
            End Using
            ' A path above the home path ends the session instead of leaving the home path.
            For Each Command As String In {"CWD ..", "CDUP", "RETR ../outside.txt", "LIST /..", "XCWD ..", "XCUP", "MLSD /..", "SIZE ../outside.txt", "SITE CHMOD 644 ../outside.txt"}
                ' Each command gets a fresh login, because a path that leaves home ends the
                ' session.
                Using Client As FtpClient = Service.Login("alice", "pw")
                    ' Nothing as the reply means the connection ended, not that an error reply
                    ' came.
                    Assert.Null(Client.Send(Command))
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' With redirection on, LIST, RETR and STOR data links run through the proxy in both passive
    ''' and active mode; each upload is 100000 bytes plus the mode name, so each mode writes its own
    ''' file.
    ''' </summary>
    <Fact>
    Public Sub RedirectedDataLinksCarryListRetrAndStorInBothModes()
        Using Service As New ProxyService
            File.WriteAllText(Path.Combine(Service.Target.Root, "known.txt"), "known contents")
            Service.AddUser("alice", "pw", Redirect:=True)
            Using Client As FtpClient = Service.Login("alice", "pw")
                For Each Active As Boolean In {False, True}
                    Dim Replies As New List(Of String)
                    Assert.Equal("known contents", Encoding.ASCII.GetString(Client.Transfer("RETR known.txt", Active, Replies)))
                    Dim Upload As Byte() = Encoding.ASCII.GetBytes(New String("x"c, 100000) & Active.ToString)
                    Client.Transfer("STOR up" & Active.ToString & ".txt", Active, Replies, Upload)
                    ' The stored file is checked at full length, not only for existence, as it can
                    ' appear on the target before the whole upload has arrived.
                    Assert.True(WaitFor(Function() File.Exists(Path.Combine(Service.Target.Root, "up" & Active.ToString & ".txt")) AndAlso File.ReadAllBytes(Path.Combine(Service.Target.Root, "up" & Active.ToString & ".txt")).Length = Upload.Length))
                    Assert.Contains("known.txt", Encoding.ASCII.GetString(Client.Transfer("LIST", Active, Replies)))
                    ' The proxy's own PASV reply names its listener (the target writes "passive mode").
                    If Not Active Then Assert.StartsWith("227 Entering Passive Mode (", Replies(0))
                    ' Every reply collected in both modes must be a transfer, 200 or PASV reply;
                    ' any error code fails the test.
                    Assert.All(Replies, Sub(Reply) Assert.Matches("^(150|125|200|226|227)", Reply))
                Next
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Without redirection the target's PASV reply must reach the client unchanged, which the
    ''' lowercase "passive" of the target's wording shows.
    ''' </summary>
    <Fact>
    Public Sub PassiveReplyPassesThroughWithoutRedirection()
        Using Service As New ProxyService
            File.WriteAllText(Path.Combine(Service.Target.Root, "known.txt"), "known contents")
            Service.AddUser("alice", "pw")
            Using Client As FtpClient = Service.Login("alice", "pw")
                Dim Replies As New List(Of String)
                Assert.Equal("known contents", Encoding.ASCII.GetString(Client.Transfer("RETR known.txt", False, Replies)))
                ' The target's own reply, unchanged.
                Assert.StartsWith("227 Entering passive mode (", Replies(0))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A read-only account gets the fixed "550 Permission denied." for each command that changes
    ''' files, the X-prefixed forms and SITE CHMOD included, while RETR still works.
    ''' </summary>
    <Fact>
    Public Sub ReadOnlyAccountCanReadButNotChange()
        Using Service As New ProxyService
            File.WriteAllText(Path.Combine(Service.Target.Root, "known.txt"), "known contents")
            Service.AddUser("reader", "pw", IsReadOnly:=True)
            Using Client As FtpClient = Service.Login("reader", "pw")
                For Each Command As String In {"STOR a.txt", "APPE a.txt", "DELE known.txt", "RNFR known.txt", "RNTO b.txt", "MKD d", "RMD d", "XMKD d", "XRMD d", "SITE CHMOD 600 known.txt"}
                    Assert.Equal("550 Permission denied.", Client.Send(Command))
                Next
                ' Two commands in one write are each checked.
                Dim Pipelined As String() = {Client.Send("NOOP" & vbCrLf & "DELE known.txt"), Client.ReadReply()}
                Assert.Contains("550 Permission denied.", Pipelined)
                ' The file still existing shows that the DELE never reached the target.
                Assert.True(File.Exists(Path.Combine(Service.Target.Root, "known.txt")))
                Dim Replies As New List(Of String)
                Assert.Equal("known contents", Encoding.ASCII.GetString(Client.Transfer("RETR known.txt", False, Replies)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub UploadExtensionFilterRefusesListedTypes()
        Using Service As New ProxyService
            ' LimitExt lists the refused upload extensions, split by semicolons: STOR x.asp gets
            ' 553 from the proxy and no file, while x.txt reaches the target.
            Service.AddUser("alice", "pw", LimitExt:="asp;aspx")
            Using Client As FtpClient = Service.Login("alice", "pw")
                Assert.Equal("553 File type not allowed.", Client.Send("STOR x.asp"))
                Dim Replies As New List(Of String)
                Client.Transfer("STOR x.txt", False, Replies, Encoding.ASCII.GetBytes("text"))
                Assert.True(WaitFor(Function() File.Exists(Path.Combine(Service.Target.Root, "x.txt"))))
                Assert.False(File.Exists(Path.Combine(Service.Target.Root, "x.asp")))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A login past MaxCount for the account, or past MaxCountPerIP from one address, gets 421 and
    ''' counts as a link try.
    ''' </summary>
    <Fact>
    Public Sub LoginsPastMaxCountAreRefusedAndCountedAsLinkTries()
        Using Service As New ProxyService
            Module_Interface.Block_Setting_Set(1, 60, 600, 0, 120, 600)
            Service.AddUser("one", "pw", MaxCount:=1)
            Service.AddUser("perip", "pw", MaxCountPerIP:=1)
            ' First stays logged in while Second tries, so the account is already at its limit of
            ' one.
            Using First As FtpClient = Service.Login("one", "pw"), Second As FtpClient = Service.Connect()
                Second.Send("USER one")
                Assert.StartsWith("421 Too many connections for this user.", Second.Send("PASS pw"))
                Assert.True(Second.IsClosed())
            End Using
            Using First As FtpClient = Service.Login("perip", "pw"), Second As FtpClient = Service.Connect()
                Second.Send("USER perip")
                Assert.StartsWith("421 Too many connections for this user from your address.", Second.Send("PASS pw"))
            End Using
            ' Login_Limited is the event the refused logins must leave.
            Assert.True(Service.HasEvent("Login_Limited"))
            ' Two link tries with MaxTries 1 block the address.
            Assert.Contains(Module_Interface.Block_Get_Temp(), Function(Item) Item.IP.Equals(IPAddress.Loopback))
            ' Once the address is blocked, a new connection gets no welcome.
            Assert.Null(Service.Connect().Welcome)
        End Using
    End Sub

    ''' <summary>
    ''' The proxy answers some commands itself: SITE PSWD gets a 502 about passwords, the listed
    ''' commands get "502 Command not allowed.", and the session stays usable, as the 257 for PWD
    ''' afterwards shows.
    ''' </summary>
    <Fact>
    Public Sub ProxyAnswersSomeCommandsItself()
        Using Service As New ProxyService
            Service.AddUser("alice", "pw", Redirect:=True)
            Using Client As FtpClient = Service.Login("alice", "pw")
                Assert.StartsWith("502 Passwords", Client.Send("SITE PSWD old new"))
                For Each Command As String In {"REIN", "ACCT x", "SMNT /", "NLST", "STAT -L", "SITE IP"}
                    Assert.Equal("502 Command not allowed.", Client.Send(Command))
                Next
                Assert.StartsWith("257", Client.Send("PWD"))
            End Using
        End Using
    End Sub
End Class
