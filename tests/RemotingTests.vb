Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports MainService

''' <summary>
''' The manager's calls through Class_RemotingServer over a real TcpChannel, connected as the
''' manager's Module_Main connects.
''' </summary>
Public Class RemotingTests
    ''' <summary>
    ''' Drives the ManagementInterface calls over a real TcpChannel to Class_RemotingServer and
    ''' checks their effect on Module_Interface and SettingExchange, the module state they share
    ''' with the in-process ProxyService that each test starts. Manager registers the host side once
    ''' per process and keeps its port in RemotingPort, which stays zero until then. Every later
    ''' Manager call only builds a new proxy and authenticates it. The tests that use Manager start
    ''' their ProxyService first, so the remote object acts on a running service.
    ''' </summary>
    Private Shared RemotingPort As Integer

    ''' <summary>
    ''' Mono's IPAddress.Any and IPAddress.Loopback do not serialize, so the calls take parsed addresses, as the manager's do.
    ''' The host's side once (a channel and the well-known object), then the manager's side, to this host or to the one at HostPort.
    ''' </summary>
    Friend Shared Function Manager(Optional ByVal Authenticate As Boolean = True, Optional ByVal HostPort As Integer = 0) As ManagementInterface.ManagementInterface
        ' RemotingPort also serves as the registered-once flag, because a second TcpChannel
        ' registered under the default channel name throws; later calls go straight to connecting.
        If RemotingPort = 0 Then
            RemotingPort = FreePort()
            ' False turns off channel security. The port comes from FreePort, so it is not
            ' expected to clash with another listener.
            ChannelServices.RegisterChannel(New TcpChannel(RemotingPort), False)
            ' Singleton mode gives every proxy the same server instance, yet
            ' AuthDataHoldsOnlyForTheClientThatGaveIt expects authentication not to carry across
            ' clients.
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(FTPShadowConsoleService.Class_RemotingServer), "FTPShadow2", WellKnownObjectMode.Singleton)
        End If
        Dim RemotingObject As ManagementInterface.ManagementInterface = Activator.GetObject(GetType(ManagementInterface.ManagementInterface), "tcp://localhost:" & If(HostPort = 0, RemotingPort, HostPort) & "/FTPShadow2")
        ' AuthData must return True for the accepted key and False for any other. With
        ' Authenticate False, the proxy comes back unauthenticated so that callers can check the
        ' refusals.
        Assert.Equal(Authenticate, RemotingObject.AuthData(If(Authenticate, "AuthKey", "another key")))
        Return RemotingObject
    End Function

    ''' <summary>
    ''' Each refusal is checked two ways: by the call's own return value (Nothing or False), and,
    ''' for the calls that return nothing, by the shared service state afterwards.
    ''' </summary>
    <Fact>
    Public Sub EveryCallIsRefusedBeforeAuthData()
        Using Service As New ProxyService
            Service.AddUser("alice", "pw")
            Dim Remote As ManagementInterface.ManagementInterface = Manager(Authenticate:=False)
            Assert.Null(Remote.DB_Read())
            ' Had this insert succeeded it would have added a second row; the single-row check at
            ' the end shows it was dropped.
            Assert.False(Remote.DB_Insert("bob", "x", "127.0.0.1", 21, "a", "b", "/", "", False, False, 0, 0, True, IPAddress.Parse("0.0.0.0")))
            Assert.False(Remote.DB_Update("alice", "x", "127.0.0.1", 21, "a", "b", "/", "", False, False, 0, 0, True, IPAddress.Parse("0.0.0.0")))
            Assert.False(Remote.DB_Delete("alice"))
            Assert.False(Remote.Block_Insert(IPAddress.Parse("127.0.0.1")))
            Assert.False(Remote.Block_Delete(IPAddress.Parse("127.0.0.1")))
            Assert.Null(Remote.Block_Read())
            Assert.Null(Remote.Block_Get_Temp())
            Assert.Null(Remote.Online_List())
            Assert.False(Remote.Online_Kill(Guid.NewGuid()))
            ' An unauthenticated caller gets False even though the service is running, as the
            ' direct Module_Interface check below confirms.
            Assert.False(Remote.Service_Status())
            ' None of these four calls returns a value, so each one is checked through
            ' Module_Interface or SettingExchange at the end.
            Remote.Service_Stop()
            Remote.Reg_Load("ABCD")
            Remote.Setting_Set(1, "other", "", 1, "other")
            Remote.Block_Setting_Set(9, 9, 9, 9, 9, 9)
            ' These are sentinels: if Setting_Get had written its ByRef outputs back, DBString
            ' would no longer read "unchanged".
            Dim DBMode As Integer = -1, DBString As String = "unchanged", ServiceIP As String = "", ServicePort As Integer = -1, Welcome As String = ""
            Remote.Setting_Get(DBMode, DBString, ServiceIP, ServicePort, Welcome)
            Assert.Equal("unchanged", DBString)
            Assert.True(Module_Interface.Service_Status)
            ' Reg_Load, Setting_Set and Block_Setting_Set were refused, so the values ProxyService
            ' set remain: the empty key, XML mode and the zero limit.
            Assert.Equal("", SettingExchange.Reg)
            Assert.Equal(SettingExchange.DB_Mode.XML, SettingExchange.DBMode)
            Assert.Equal(0, SettingExchange.Block_TryLink_MaxTries)
            ' Only alice, who was added in-process, is present, so the remote DB_Insert of bob had
            ' no effect.
            Assert.Single(Module_Interface.DB_Read().Tables(0).Rows)
        End Using
    End Sub

    ''' <summary>
    ''' A thread started under SuppressFlow does not carry this thread's call context into the
    ''' remoting call. That makes it look like a different client while using the same proxy.
    ''' </summary>
    <Fact>
    Public Sub AuthDataHoldsOnlyForTheClientThatGaveIt()
        Using Service As New ProxyService
            Dim Remote As ManagementInterface.ManagementInterface = Manager()
            ' Another client: a thread that does not carry this one's call context.
            Dim OtherRead As DataSet = New DataSet, Other As Threading.Thread
            Using Threading.ExecutionContext.SuppressFlow()
                Other = New Threading.Thread(Sub() OtherRead = Remote.DB_Read())
                Other.Start()
            End Using
            ' The join must come before the assertion, because OtherRead is written on the other
            ' thread.
            Other.Join()
            Assert.Null(OtherRead)
            ' The original thread can still read, so the other thread's refusal did not revoke
            ' this client's authentication.
            Assert.NotNull(Remote.DB_Read())
        End Using
    End Sub

    ''' <summary>
    ''' Nothing is registered here, and a fresh FreePort port has no listener, so the first call
    ''' through the proxy fails to connect; any exception type is accepted.
    ''' </summary>
    <Fact>
    Public Sub ManagerCannotConnectWithoutTheService()
        Dim Remote As ManagementInterface.ManagementInterface = Activator.GetObject(GetType(ManagementInterface.ManagementInterface), "tcp://localhost:" & FreePort() & "/FTPShadow2")
        Assert.ThrowsAny(Of Exception)(Function() Remote.AuthData("AuthKey"))
    End Sub

    <Fact>
    Public Sub UsersAreCreatedReadUpdatedAndDeleted()
        Using Service As New ProxyService
            Dim Remote As ManagementInterface.ManagementInterface = Manager()
            ' This is the same 24-character '=' hash that AddUser stores when Password is Nothing.
            ' MaxCount 2 and NeedRedirection True are read back below.
            Assert.True(Remote.DB_Insert("bob", New String("="c, 24), "127.0.0.1", Service.Target.Port, "target", "secret", "/", "asp", False, True, 2, 1, True, IPAddress.Parse("0.0.0.0")))
            ' A second insert for an existing UserID is refused.
            Assert.False(Remote.DB_Insert("bob", "x", "127.0.0.1", 21, "a", "b", "/", "", False, False, 0, 0, True, IPAddress.Parse("0.0.0.0")))
            ' Rows(0) is bob, because each ProxyService starts with an empty XML store in a new
            ' folder.
            Dim Row As DataRow = Remote.DB_Read().Tables(0).Rows(0)
            Assert.Equal("bob", Row("UserID"))
            Assert.Equal(2, CInt(Row("MaxCount")))
            Assert.True(CBool(Row("NeedRedirection")))
            ' A disabled account can be enabled again.
            Assert.True(Remote.DB_Update("bob", "x", "127.0.0.1", 21, "a", "b", "/", "", False, False, 0, 0, False, IPAddress.Parse("0.0.0.0")))
            ' Stores the hash the test comment describes, the real target port and credentials,
            ' and ReadOnly True. The proxy login below depends on this update.
            Assert.True(Remote.DB_Update("bob", "j+GLPUCuPCmHVMuw4o7l4Y==", "127.0.0.1", Service.Target.Port, "target", "secret", "/", "asp", True, True, 2, 1, True, IPAddress.Parse("0.0.0.0")))
            Row = Remote.DB_Read().Tables(0).Rows(0)
            Assert.True(CBool(Row("ReadOnly")))
            ' The hash the manager stores for "pw" logs in through the proxy.
            Service.Login("bob", "pw").Dispose()
            ' Deleting a user who no longer exists returns False, as the second delete shows.
            Assert.True(Remote.DB_Delete("bob"))
            Assert.Empty(Remote.DB_Read().Tables(0).Rows)
            Assert.False(Remote.DB_Delete("bob"))
        End Using
    End Sub

    <Fact>
    Public Sub PermanentBlockListIsEdited()
        Using Service As New ProxyService
            Dim Remote As ManagementInterface.ManagementInterface = Manager()
            ' Each ProxyService uses a new XML file, so the permanent list starts empty.
            Assert.Empty(Remote.Block_Read())
            Assert.True(Remote.Block_Insert(IPAddress.Parse("10.1.2.3")))
            Assert.Equal(IPAddress.Parse("10.1.2.3"), Assert.Single(Remote.Block_Read()))
            Assert.True(Remote.Block_Delete(IPAddress.Parse("10.1.2.3")))
            Assert.Empty(Remote.Block_Read())
        End Using
    End Sub

    <Fact>
    Public Sub BlockSettingsAndTempBlocksAreManaged()
        Using Service As New ProxyService
            Dim Remote As ManagementInterface.ManagementInterface = Manager()
            ' The six values come back in the same order through Block_Setting_Get's ByRef
            ' parameters.
            Remote.Block_Setting_Set(4, 50, 500, 1, 100, 1000)
            Dim Values(5) As Integer
            Remote.Block_Setting_Get(Values(0), Values(1), Values(2), Values(3), Values(4), Values(5))
            Assert.Equal({4, 50, 500, 1, 100, 1000}, Values)
            Service.AddUser("alice", "pw")
            ' Two wrong passwords from loopback are enough to produce a temporary block under the
            ' settings just set.
            For Try_ As Integer = 1 To 2
                Service.WrongPassword("alice")
            Next
            Dim Blocked As ManagementInterface.StructureModule.TempBlockItemStructure = Assert.Single(Remote.Block_Get_Temp())
            ' The blocked entry compares equal to IPAddress.Loopback, since the failed logins came
            ' from 127.0.0.1.
            Assert.Equal(IPAddress.Loopback, Blocked.IP)
            ' The removal takes a parsed address, and the empty list afterwards shows that it
            ' matched the loopback entry.
            Remote.Block_Remove_Temp(IPAddress.Parse("127.0.0.1"))
            Assert.Empty(Remote.Block_Get_Temp())
        End Using
    End Sub

    <Fact>
    Public Sub OnlineUsersAreListedAndKilled()
        Using Service As New ProxyService
            Dim Remote As ManagementInterface.ManagementInterface = Manager()
            Service.AddUser("alice", "pw")
            Using Client As FtpClient = Service.Login("alice", "pw")
                ' Exactly one session is listed, because tests do not run in parallel and each one
                ' has its own service.
                Dim User As ManagementInterface.StructureModule.UserInfoStructureWithGUID = Assert.Single(Remote.Online_List())
                Assert.Equal("alice", User.Name)
                ' Online_Kill takes the LinkID that the list reported. IsClosed then reads until
                ' the proxy drops the client's socket.
                Assert.True(Remote.Online_Kill(User.LinkID))
                Assert.True(Client.IsClosed())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ServiceIsStoppedStartedAndItsSettingsSet()
        Using Service As New ProxyService
            Dim Remote As ManagementInterface.ManagementInterface = Manager()
            Assert.True(Remote.Service_Status())
            ' Service_Stop returns nothing; the status and a refused connection on the port show
            ' that the listener closed.
            Remote.Service_Stop()
            Assert.False(Remote.Service_Status())
            Assert.False(CanConnect(Service.Port))
            ' NewFolder creates only the directory; the file exists only once Setting_Set has
            ' saved to it.
            Dim NewFile As String = IO.Path.Combine(NewFolder(), "Other.xml")
            ' Keeps the same port, so Service.Connect, which reads SettingExchange.ServicePort,
            ' still reaches the restarted listener.
            Remote.Setting_Set(0, NewFile, "", Service.Port, "Hello there.")
            Dim DBMode As Integer = -1, DBString As String = "", ServiceIP As String = Nothing, ServicePort As Integer = 0, Welcome As String = ""
            Remote.Setting_Get(DBMode, DBString, ServiceIP, ServicePort, Welcome)
            ' Both sides are compared as strings, so one assertion covers the mixed Integer and
            ' String outputs.
            Assert.Equal({"0", NewFile, "", Service.Port.ToString, "Hello there."}, {DBMode.ToString, DBString, ServiceIP, ServicePort.ToString, Welcome})
            Assert.True(IO.File.Exists(NewFile))
            Assert.True(Remote.Service_Start())
            Using Client As FtpClient = Service.Connect()
                Assert.EndsWith("220 Hello there.", Client.Welcome)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RegisteredKeyIsStoredAndTheOptionsReloaded()
        Using Service As New ProxyService
            Dim Remote As ManagementInterface.ManagementInterface = Manager()
            ' Set directly in SettingExchange rather than through the remote interface; the
            ' welcome after Reg_Load shows that the reload picked it up.
            SettingExchange.Welcome = "Reloaded."
            Remote.Reg_Load("ABCD")
            Assert.Equal("ABCD", SettingExchange.Reg)
            Using Client As FtpClient = Service.Connect()
                ' ABCD does not register the copy, so the unregistered line comes before the
                ' welcome.
                Assert.Equal("220-This copy is not registered." & vbCrLf & "220 Reloaded.", Client.Welcome)
            End Using
            ' KeepAlive is only checked for not throwing.
            Remote.KeepAlive()
        End Using
    End Sub
End Class
