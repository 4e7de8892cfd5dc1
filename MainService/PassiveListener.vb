Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' One data link carried through the proxy: it listens on a free port for one connection,
''' connects to the other end, and copies bytes both ways between the two sockets until one side
''' closes.
''' </summary>
Friend NotInheritable Class PassiveListener
    Public Event Closed()
    Public Event Failed()

    Private Listener As TcpListener
    Private Accepted As Socket
    Private Connected As Socket
    Private Finished As Boolean

    ''' <summary>
    ''' Listens on a free port of every address and returns that endpoint.
    ''' </summary>
    Public Function Start() As IPEndPoint
        Listener = New TcpListener(IPAddress.Any, 0)
        Listener.Start(1)
        Dim AcceptThread As New Thread(AddressOf AcceptTask)
        AcceptThread.IsBackground = True
        AcceptThread.Start()
        Return CType(Listener.LocalEndpoint, IPEndPoint)
    End Function

    ''' <summary>
    ''' Connects to Target from Local's address; False when it cannot.
    ''' </summary>
    Public Function Connect(ByVal Target As IPEndPoint, ByVal Local As IPEndPoint) As Boolean
        Try
            Connected = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Connected.Bind(New IPEndPoint(Local.Address, 0))
            Connected.Connect(Target)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub [Stop]()
        Finish()
    End Sub

    Private Sub AcceptTask()
        Try
            Accepted = Listener.AcceptSocket()
            Listener.Stop()
            Dim BackThread As New Thread(AddressOf CopyBack)
            BackThread.IsBackground = True
            BackThread.Start()
            Copy(Accepted, Connected)
        Catch ex As Exception
            If Finish() Then RaiseEvent Failed()
        End Try
    End Sub

    Private Sub CopyBack()
        Try
            Copy(Connected, Accepted)
        Catch ex As Exception
            If Finish() Then RaiseEvent Failed()
        End Try
    End Sub

    Private Sub Copy(ByVal Source As Socket, ByVal Target As Socket)
        Dim Buffer(8191) As Byte
        Dim Length As Integer = Source.Receive(Buffer)
        Do While Length > 0
            Target.Send(Buffer, Length, SocketFlags.None)
            Length = Source.Receive(Buffer)
        Loop
        If Finish() Then RaiseEvent Closed()
    End Sub

    ''' <summary>
    ''' Closes everything; True only for the first call, so no event follows Stop or another ending.
    ''' </summary>
    Private Function Finish() As Boolean
        SyncLock Me
            If Finished Then Return False
            Finished = True
        End SyncLock
        CloseAll()
        Return True
    End Function

    Private Sub CloseAll()
        Try
            Listener.Stop()
        Catch ex As Exception
        End Try
        For Each Link As Socket In New Socket() {Accepted, Connected}
            If Link Is Nothing Then Continue For
            Try
                Link.Shutdown(SocketShutdown.Both)
            Catch ex As Exception
            End Try
            Link.Close()
        Next
    End Sub
End Class
