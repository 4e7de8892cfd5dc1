Imports MainService

''' <summary>
''' The SQL Server store (DBMode 1) through Module_Interface, against the SQL Server stand-in.
''' </summary>
Public Class SqlStoreTests
    ''' <summary>
    ''' Runs the user and block-list calls of Module_Interface against the SQL store, with
    ''' ProxyService started in DB_Mode.SQL on SqlServerStandIn's connection string so that both
    ''' share one new database. Besides what the XML tests check, these tests check the column types
    ''' and row order that the SQL read returns. They also check that stored rows govern real logins
    ''' and connections through the proxy. Each Using disposes its resources in reverse order, so
    ''' the service stops before the database process is killed.
    ''' </summary>
    <Fact>
    Public Sub UsersAreInsertedReadUpdatedAndDeleted()
        Using Sql As New SqlServerStandIn, Service As New ProxyService(SettingExchange.DB_Mode.SQL, Sql.ConnectionString)
            Service.AddUser("bob", "pw", Home:="pub", MaxCount:=3)
            Service.AddUser("alice", Nothing)
            Assert.False(Module_Interface.DB_Insert("bob", "x", "h", 1, "a", "b", "/", "", False, False, 0, 0, True, IPAddress.Any))
            Dim Users As DataTable = Module_Interface.DB_Read().Tables(0)
            ' Rows come back ordered by UserID: alice comes before bob even though bob was
            ' inserted first.
            Assert.Equal({"alice", "bob"}, {Users.Rows(0)("UserID"), Users.Rows(1)("UserID")})
            Assert.Equal(GetType(Integer), Users.Columns("MaxCount").DataType)
            Assert.Equal(GetType(Boolean), Users.Columns("ReadOnly").DataType)
            Assert.Equal(3, Users.Rows(1)("MaxCount"))
            ' AddUser passes IPAddress.Any, and the store keeps it in its text form.
            Assert.Equal("0.0.0.0", Users.Rows(1)("LocalIP"))
            Assert.True(Module_Interface.DB_Update("bob", "hash", "127.0.0.1", 2100, "a", "b", "/pub", "asp", True, True, 5, 2, False, IPAddress.Parse("127.0.0.1")))
            Dim Bob As DataRow = Module_Interface.DB_Read().Tables(0).Rows(1)
            ' Values are compared through ToString, so booleans and numbers can share one
            ' assertion with the strings.
            Assert.Equal({"hash", "2100", "True", "True", "5", "2", "False", "127.0.0.1"}, {Bob("PasswordHashed"), Bob("Port").ToString, Bob("ReadOnly").ToString, Bob("NeedRedirection").ToString, Bob("MaxCount").ToString, Bob("MaxCountPerIP").ToString, Bob("Enabled").ToString, Bob("LocalIP")})
            ' Updating a missing user returns False rather than inserting it.
            Assert.False(Module_Interface.DB_Update("nobody", "hash", "h", 1, "a", "b", "/", "", False, False, 0, 0, True, IPAddress.Any))
            Assert.True(Module_Interface.DB_Delete("bob"))
            Assert.False(Module_Interface.DB_Delete("bob"))
            Assert.Single(Module_Interface.DB_Read().Tables(0).Rows)
        End Using
    End Sub

    <Fact>
    Public Sub StoredUserLogsInThroughTheProxy()
        Using Sql As New SqlServerStandIn, Service As New ProxyService(SettingExchange.DB_Mode.SQL, Sql.ConnectionString)
            IO.Directory.CreateDirectory(IO.Path.Combine(Service.Target.Root, "pub"))
            Service.AddUser("bob", "pw", Home:="pub")
            Service.AddUser("off", "pw", Enabled:=False)
            Using Client As FtpClient = Service.Login("bob", "pw")
                ' The home folder pub appears to the client as its root.
                Assert.StartsWith("257 ""/""", Client.Send("PWD"))
            End Using
            Assert.StartsWith("530", Service.WrongPassword("bob"))
            Using Client As FtpClient = Service.Connect()
                ' A disabled account is refused at USER, before any password is sent.
                Assert.StartsWith("530", Client.Send("USER off"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PermanentBlockListIsKeptAndTakesEffect()
        Using Sql As New SqlServerStandIn, Service As New ProxyService(SettingExchange.DB_Mode.SQL, Sql.ConnectionString)
            Assert.Empty(Module_Interface.Block_Read())
            Assert.True(Module_Interface.Block_Insert(IPAddress.Loopback))
            Assert.False(Module_Interface.Block_Insert(IPAddress.Loopback))
            Assert.Equal(IPAddress.Loopback, Assert.Single(Module_Interface.Block_Read()))
            Using Client As FtpClient = Service.Connect()
                ' A blocked address gets no welcome line, so ReadReply returns Nothing.
                Assert.Null(Client.Welcome)
            End Using
            Assert.True(Module_Interface.Block_Delete(IPAddress.Loopback))
            Assert.False(Module_Interface.Block_Delete(IPAddress.Loopback))
            Assert.Empty(Module_Interface.Block_Read())
            Using Client As FtpClient = Service.Connect()
                Assert.NotNull(Client.Welcome)
            End Using
        End Using
    End Sub
End Class
