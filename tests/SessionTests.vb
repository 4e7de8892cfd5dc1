Imports MainService

''' <summary>
''' Events, the online list and kill, and the licence state a client sees in the welcome.
''' </summary>
Public Class SessionTests
    ''' <summary>
    ''' Runs real logins through ProxyService and checks what Module_Interface reports about them.
    ''' It covers the LogRaised events that ProxyService collects, the online list and Online_Kill,
    ''' and the unregistered notice after a key that does not decode is loaded. Events are checked
    ''' by polling through HasEvent, and the online list is polled with WaitFor after a kill,
    ''' because both settle on other threads.
    ''' </summary>
    <Fact>
    Public Sub SessionEventsReachLogRaised()
        Using Service As New ProxyService
            Service.AddUser("alice", "pw")
            Using Client As FtpClient = Service.Login("alice", "pw")
                Client.Send("QUIT")
            End Using
            Service.WrongPassword("alice")
            ' Events are matched by prefix, because the rest of each event's text, such as the
            ' client's port, varies.
            For Each Prefix As String In {"Connect: FTP Command Port: 127.0.0.1:", "Login: UserID:alice", "RemoteLogin: Target server login OK.", "Disconnect: User Quit", "Login_Failed: UserID:alice; WrongPassword"}
                Assert.True(Service.HasEvent(Prefix), Prefix)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub OnlineListShowsTheUserAndKillEndsTheSession()
        Using Service As New ProxyService
            ' With nobody online, the list is Nothing rather than an empty list.
            Assert.Null(Module_Interface.Online_List())
            Service.AddUser("alice", "pw")
            Using Client As FtpClient = Service.Login("alice", "pw")
                Dim Online As ManagementInterface.StructureModule.ListOfUserInfoStructureWithGUID = Module_Interface.Online_List()
                Dim User As ManagementInterface.StructureModule.UserInfoStructureWithGUID = Assert.Single(Online)
                Assert.Equal("alice", User.Name)
                Assert.Equal(IPAddress.Loopback, User.IP)
                Assert.True(Module_Interface.Online_Kill(User.LinkID))
                Assert.True(Client.IsClosed())
                ' The session leaves the list after the kill on its own time, so the list is
                ' polled; a second kill of the same LinkID then fails.
                Assert.True(WaitFor(Function() Module_Interface.Online_List() Is Nothing))
                Assert.False(Module_Interface.Online_Kill(User.LinkID))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub KeyThatDoesNotDecodeIsStoredAndTheCopyStaysUnregistered()
        Using Service As New ProxyService
            Dim Saved As Integer = 0
            ' Counts NeedSave raises, so the test shows that Reg_Load asks exactly once for the
            ' key to be saved.
            Dim OnSave As SettingExchange.NeedSaveEventHandler = Sub() Saved += 1
            AddHandler SettingExchange.NeedSave, OnSave
            Module_Interface.Reg_Load("ABCD")
            RemoveHandler SettingExchange.NeedSave, OnSave
            Assert.Equal("ABCD", SettingExchange.Reg)
            Assert.Equal(1, Saved)
            Using Client As FtpClient = Service.Connect()
                Assert.Equal("220-This copy is not registered." & vbCrLf & "220 You are welcome.", Client.Welcome)
            End Using
        End Using
    End Sub
End Class
