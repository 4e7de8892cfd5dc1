Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports MainService

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Free loopback ports, temporary folders and a wait that gives up after ten seconds.
''' </summary>
Public Module TestSupport
    ''' <summary>
    ''' Provides the fixtures the tests share: free loopback ports, temporary folders, polling, a
    ''' pyftpdlib target server, the proxy started through Module_Interface, a line-based FTP
    ''' client, and a Python SQL server process. ProxyService resets the shared SettingExchange
    ''' values, starts TargetServer and then the service, and records LogRaised events; tests drive
    ''' it through FtpClient. SettingExchange and Module_Interface are shared module state, so the
    ''' assembly attribute turns off parallel test runs. Both Python-backed fixtures start their
    ''' process through StartPython, which returns only once the port accepts connections.
    ''' </summary>
    Public Function FreePort() As Integer
        ' Port 0 lets the operating system pick an unused port, which is read back from
        ' LocalEndpoint before the listener is released.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Dim Port As Integer = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        Return Port
    End Function

    Public Function NewFolder() As String
        ' A dashless GUID keeps each folder name unique across tests.
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "ftpshadow-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Public Function WaitFor(ByVal Condition As Func(Of Boolean)) As Boolean
        ' Returns True as soon as Condition holds; otherwise it polls every 100 ms and gives False
        ' once ten seconds have passed.
        Dim Deadline As Date = Now.AddSeconds(10)
        Do Until Condition()
            If Now > Deadline Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Debian's python3 with Arguments, once it listens on Port; its output is read and dropped.
    ''' </summary>
    Public Function StartPython(ByVal Arguments As String, ByVal Port As Integer) As Process
        Dim Start As New ProcessStartInfo("/usr/bin/python3", Arguments)
        ' Output can only be redirected when UseShellExecute is False.
        Start.UseShellExecute = False
        Start.RedirectStandardError = True
        Start.RedirectStandardOutput = True
        Dim Server As Process = Process.Start(Start)
        ' Both streams are read asynchronously so the child does not block on a full pipe; no
        ' handler is attached, so the lines are discarded.
        Server.BeginErrorReadLine()
        Server.BeginOutputReadLine()
        ' Fails the test if the port does not accept a connection within WaitFor's ten seconds.
        Assert.True(WaitFor(Function() CanConnect(Port)), "python3 " & Arguments & " did not listen")
        Return Server
    End Function

    Public Function CanConnect(ByVal Port As Integer) As Boolean
        Try
            ' The connection is closed at once, since only whether it opened matters; exceptions
            ' other than SocketException propagate.
            Using Client As New TcpClient("127.0.0.1", Port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function
End Module

''' <summary>
''' A real target FTP server: Debian's pyftpdlib on a free loopback port, one writable account.
''' </summary>
Public NotInheritable Class TargetServer
    Implements IDisposable
    Public Const User As String = "target"
    Public Const Password As String = "secret"
    ''' <summary>
    ''' Field initializers run before the constructor body, so Port and Root are ready when the
    ''' process starts.
    ''' </summary>
    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly Root As String = NewFolder()
    Private ReadOnly Server As Process

    Public Sub New()
        ' -w gives the single account write access.
        Server = StartPython(String.Format("-m pyftpdlib -i 127.0.0.1 -p {0} -d {1} -u {2} -P {3} -w", Port, Root, User, Password), Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waiting for exit ensures the process is gone before the next test starts.
        Server.Kill()
        Server.WaitForExit()
    End Sub
End Class

''' <summary>
''' The proxy started through Module_Interface as the hosts start it, with an XML store in a
''' temporary folder and a target server; its events are kept in Events.
''' </summary>
Public NotInheritable Class ProxyService
    Implements IDisposable
    ''' <summary>
    ''' This is initialized before New runs, so the target server is already listening when the
    ''' service starts.
    ''' </summary>
    Public ReadOnly Target As New TargetServer
    Public ReadOnly Events As New List(Of String)

    Public Sub New(Optional ByVal Mode As SettingExchange.DB_Mode = SettingExchange.DB_Mode.XML, Optional ByVal DBString As String = Nothing)
        ' Resets the shared settings so that a previous test's key, port or store does not carry
        ' over.
        SettingExchange.Reg = ""
        SettingExchange.ServiceIP = ""
        SettingExchange.ServicePort = FreePort()
        SettingExchange.Welcome = "You are welcome."
        SettingExchange.DBMode = Mode
        ' A DBString of Nothing means a new XML file in a fresh folder, so each test starts with
        ' an empty store.
        SettingExchange.DBString = If(DBString, Path.Combine(NewFolder(), "Settings.xml"))
        ' Fixed block settings for every test; BlockSettingsAndTempBlocksAreManaged replaces them
        ' within its own run.
        Module_Interface.Block_Setting_Set(0, 60, 600, 0, 120, 600)
        ' Subscribed before Service_Start, so events raised while starting are captured too.
        AddHandler Module_Interface.LogRaised, AddressOf OnLogRaised
        Assert.True(Module_Interface.Service_Start())
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return SettingExchange.ServicePort
        End Get
    End Property

    ''' <summary>
    ''' Stores an account on the target server; Password Nothing makes it anonymous.
    ''' </summary>
    Public Sub AddUser(ByVal Name As String, ByVal Password As String, Optional ByVal Home As String = "/", Optional ByVal Redirect As Boolean = False, Optional ByVal IsReadOnly As Boolean = False, Optional ByVal LimitExt As String = "", Optional ByVal MaxCount As Integer = 0, Optional ByVal MaxCountPerIP As Integer = 0, Optional ByVal Enabled As Boolean = True)
        ' The stored hash is the Base64 of the MD5 of the password's ASCII bytes. The 16 digest
        ' bytes always encode to 24 characters, the same length as the '=' string used when
        ' Password is Nothing.
        Dim Hash As String = If(Password Is Nothing, New String("="c, 24), Convert.ToBase64String(Security.Cryptography.MD5.Create().ComputeHash(Encoding.ASCII.GetBytes(Password))))
        ' Every account points at the same target server with its fixed credentials, and uses
        ' IPAddress.Any as its local IP.
        Assert.True(Module_Interface.DB_Insert(Name, Hash, "127.0.0.1", Target.Port, TargetServer.User, TargetServer.Password, Home, LimitExt, IsReadOnly, Redirect, MaxCount, MaxCountPerIP, Enabled, IPAddress.Any))
    End Sub

    Public Function Connect() As FtpClient
        Return New FtpClient(Port)
    End Function

    Public Function Login(ByVal Name As String, Optional ByVal Password As String = Nothing) As FtpClient
        Dim Client As New FtpClient(Port)
        Dim Reply As String = Client.Send("USER " & Name)
        ' Without a password, the USER reply itself must be 230.
        If Password IsNot Nothing Then Reply = Client.Send("PASS " & Password)
        Assert.StartsWith("230", Reply)
        Return Client
    End Function

    ''' <summary>
    ''' Logs in as Name with a wrong password and returns the proxy's reply.
    ''' </summary>
    Public Function WrongPassword(ByVal Name As String) As String
        Using Client As FtpClient = Connect()
            Client.Send("USER " & Name)
            Return Client.Send("PASS wrong")
        End Using
    End Function

    Private Sub OnLogRaised(ByVal Time As Date, ByVal EventClass As Module_Event.EventClassEnum, ByVal Data As String, ByVal LinkID As Guid)
        ' Events is appended to from the service's threads and read by HasEvent, so both sides
        ' lock it.
        SyncLock Events
            Events.Add(EventClass.ToString & ": " & Data)
        End SyncLock
    End Sub

    Public Function HasEvent(ByVal Prefix As String) As Boolean
        Return WaitFor(Function()
                           SyncLock Events
                               Return Events.Exists(Function(E) E.StartsWith(Prefix))
                           End SyncLock
                       End Function)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' LogRaised is shared, so without this the disposed instance would keep receiving later
        ' tests' events.
        RemoveHandler Module_Interface.LogRaised, AddressOf OnLogRaised
        Module_Interface.Service_Stop()
        ' The target server is disposed last, after the proxy has stopped.
        Target.Dispose()
    End Sub
End Class

''' <summary>
''' A raw FTP client: one command a call, multi-line replies, passive and active data links.
''' </summary>
Public NotInheritable Class FtpClient
    Implements IDisposable
    Private ReadOnly Client As TcpClient
    Private ReadOnly Reader As StreamReader
    Public ReadOnly Welcome As String

    Public Sub New(ByVal Port As Integer)
        Client = New TcpClient("127.0.0.1", Port)
        ' With a 15-second timeout, a missing reply surfaces as an error instead of hanging the
        ' test.
        Client.ReceiveTimeout = 15000
        Reader = New StreamReader(Client.GetStream(), Encoding.ASCII)
        ' The welcome is read at construction; if the connection closes without sending a line, it
        ' is Nothing.
        Welcome = ReadReply()
    End Sub

    Public Function ReadReply() As String
        Dim Line As String = Reader.ReadLine()
        ' Nothing means the stream ended.
        If Line Is Nothing Then Return Nothing
        Dim Reply As String = Line
        ' A '-' in the fourth character opens a multi-line reply. The reply ends at the first line
        ' with the same three-digit code followed by a space, such as "220-..." then "220 Hello.";
        ' the lines are joined with CRLF.
        If Line.Length > 3 AndAlso Line(3) = "-"c Then
            Do
                Line = Reader.ReadLine()
                Reply &= vbCrLf & Line
            Loop Until Line Is Nothing OrElse (Line.Length > 3 AndAlso Line.StartsWith(Reply.Substring(0, 3)) AndAlso Line(3) = " "c)
        End If
        Return Reply
    End Function

    Public Function Send(ByVal Command As String) As String
        Dim Bytes As Byte() = Encoding.ASCII.GetBytes(Command & vbCrLf)
        Client.GetStream().Write(Bytes, 0, Bytes.Length)
        Return ReadReply()
    End Function

    ''' <summary>
    ''' True once the proxy has closed the connection.
    ''' </summary>
    Public Function IsClosed() As Boolean
        Try
            Do
                ' Reads and discards anything pending until end of stream; an IOException also
                ' counts as closed.
                If Reader.ReadLine() Is Nothing Then Return True
            Loop
        Catch ex As IOException
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Runs a command with a data link (PASV, or PORT when Active) and returns what came over it;
    ''' Upload is sent instead when given. Replies land in Replies.
    ''' </summary>
    Public Function Transfer(ByVal Command As String, ByVal Active As Boolean, ByVal Replies As List(Of String), Optional ByVal Upload As Byte() = Nothing) As Byte()
        Dim Data As Socket
        If Active Then
            Dim Listener As New TcpListener(IPAddress.Loopback, 0)
            Listener.Start()
            Dim Port As Integer = CType(Listener.LocalEndpoint, IPEndPoint).Port
            ' PORT gives the port as a high and a low byte; for example, 50001 becomes 195,81.
            Replies.Add(Send(String.Format("PORT 127,0,0,1,{0},{1}", Port \ 256, Port Mod 256)))
            Replies.Add(Send(Command))
            ' The command is sent before accepting, because the server connects back only after
            ' receiving it.
            Data = Listener.AcceptSocket()
            Listener.Stop()
        Else
            Dim Reply As String = Send("PASV")
            Replies.Add(Reply)
            ' Takes the six numbers between the parentheses of the PASV reply, trimming a closing
            ' parenthesis or period.
            Dim Parts As String() = Reply.Substring(Reply.IndexOf("(") + 1).TrimEnd(")"c, "."c).Split(","c)
            Data = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            ' The first four numbers form the address and the last two the port: high times 256
            ' plus low.
            Data.Connect(String.Join(".", Parts, 0, 4), CInt(Parts(4)) * 256 + CInt(Parts(5)))
            ' In passive mode, the data socket is connected before the command is sent.
            Replies.Add(Send(Command))
        End If
        Dim Received As New MemoryStream
        If Upload IsNot Nothing Then
            Data.Send(Upload)
            ' Shutting down the send side marks the end of the upload; the loop below then reads
            ' until the server closes the link.
            Data.Shutdown(SocketShutdown.Send)
        End If
        Dim Buffer(8191) As Byte
        Dim Length As Integer = Data.Receive(Buffer)
        Do While Length > 0
            Received.Write(Buffer, 0, Length)
            Length = Data.Receive(Buffer)
        Loop
        Data.Close()
        ' The completion reply arrives after the data link has closed.
        Replies.Add(ReadReply())
        Return Received.ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Close()
    End Sub
End Class

''' <summary>
''' The SQL Server stand-in (stubs/tds_sqlite.py) on a free loopback port, with a new database made
''' from the shipped schema.
''' </summary>
Public NotInheritable Class SqlServerStandIn
    Implements IDisposable
    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly Server As Process

    Public Sub New()
        ' Four levels above the test assembly's folder is taken as the root that holds stubs and
        ' MainService.
        Dim Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(SqlServerStandIn).Assembly.Location), "..", "..", "..", ".."))
        ' The script's arguments are the port, a new SQLite file in a fresh folder, and the schema
        ' file.
        Server = StartPython(String.Format("{0} {1} {2} {3}", Path.Combine(Root, "stubs", "tds_sqlite.py"), Port, Path.Combine(NewFolder(), "FTPShadowDatabase.sqlite"), Path.Combine(Root, "MainService", "FTPShadowDatabase.sql")), Port)
    End Sub

    Public ReadOnly Property ConnectionString As String
        Get
            ' Data Source gives the host and port in SQL Server's comma form.
            Return "Data Source=127.0.0.1," & Port & ";User ID=sa;Password=x"
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
    End Sub
End Class
