' Accepts incoming TCP connections on one endpoint, turns away addresses the AddressFilter
' restricts, and runs an FtpSession for each remaining connection under a fresh Guid. TryListen
' must succeed first: it starts the listener, creates the _clients dictionary and launches the
' polling thread that fills it. KillClient and Shutdown find sessions in that same dictionary
' under SyncLock on it, the lock sessions also take when they remove themselves. Shutdown aborts
' the thread, stops the listener, stops every session and drops the dictionary.
Imports System.Net.Sockets
Imports System.Net

Friend NotInheritable Class ConnectionListener
    Private Listener As TcpListener
    Friend _clients As Dictionary(Of Guid, FtpSession)
    Private ListenThread As Threading.Thread

    ''' <summary>
    ''' If the requested port cannot be bound, it retries on port 0 so the system picks a free port,
    ''' stores that port in SettingExchange, asks for a save and writes it back into EP; for
    ''' example, a busy port 21 might end up as 50123 in both places.
    ''' </summary>
    Public Function TryListen(ByRef EP As System.Net.IPEndPoint) As Boolean
        Try
            Listener = New TcpListener(EP)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return False
        End Try

        Try
            Try
                Listener.Start()
            Catch ex As Exception
                Dim EP2 As IPEndPoint
                EP.Port = 0
                Listener = New TcpListener(EP)
                Listener.Start()

                ' LocalEndpoint gives the port actually bound only after Start has run.
                EP2 = Listener.LocalEndpoint
                SettingExchange.ServicePort = EP2.Port
                SettingExchange.RaiseNeedSave()

                EP.Port = EP2.Port
            End Try
        Catch ex2 As Exception
            Console.WriteLine(ex2.Message)
            Listener.Stop()
            Listener = Nothing
            Return False
        End Try

        ' Created only after listening succeeds; KillClient and Shutdown lock on it and need it to
        ' exist.
        _clients = New Dictionary(Of Guid, FtpSession)

        'Thread
        ListenThread = New Threading.Thread(AddressOf ListenTask)
        ListenThread.IsBackground = True
        ListenThread.Priority = Threading.ThreadPriority.Highest
        ListenThread.Start()
        Return True
    End Function

    Public Sub Shutdown()
        Try
            ListenThread.Abort()

            Listener.Stop()
            Listener = Nothing
            ListenThread = Nothing

            'close all clients
            Dim Key() As Guid
            ' Exit Sub inside Try still runs Finally, so _clients is Nothing after every path.
            ' Sessions remove themselves from _clients under SyncLock, on their own threads.
            SyncLock _clients
                If _clients.Count = 0 Then Exit Sub
                ' Keys are copied first because stopping a session can remove its entry from this
                ' dictionary, and the ContainsKey check skips entries gone since the copy.
                ReDim Key(0 To _clients.Keys.Count - 1)
                _clients.Keys.CopyTo(Key, 0)

                Dim I As Integer
                Dim LinkID As Guid
                For I = 0 To Key.Length - 1
                    LinkID = Key(I)
                    If _clients.ContainsKey(LinkID) Then
                        _clients.Item(LinkID).Stop()
                    End If
                Next
            End SyncLock
            Key = Nothing
        Catch ex As Exception
            Exit Sub
        Finally
            _clients = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' True only means the ID was present and Stop was called on its session.
    ''' </summary>
    Public Function KillClient(ByVal LinkID As Guid) As Boolean
        SyncLock _clients
            If _clients.ContainsKey(LinkID) = False Then Return False
            _clients.Item(LinkID).Stop()
        End SyncLock
        Return True
    End Function

    Private Sub ListenTask()
        Dim Socket As Socket
        Dim RemoteEndPoint As IPEndPoint
        Dim LinkID As Guid
        Dim Session As FtpSession
        While True
            Try
                ' Pending is polled every 200 ms instead of blocking in AcceptSocket; the loop has
                ' no exit of its own, and any exception just starts the next pass.
                If Listener.Pending = False Then
                    'do nothing
                    Threading.Thread.Sleep(200)
                    Continue While
                Else
                    'got Connection
                    Socket = Listener.AcceptSocket
                    RemoteEndPoint = CType(Socket.RemoteEndPoint, IPEndPoint)

                    'Is it block?
                    If AddressFilter.IsRestricted(RemoteEndPoint.Address) Then
                        Socket.Shutdown(SocketShutdown.Both)
                        Socket.Close()
                        'blocked
                        Continue While
                    End If
                End If

                LinkID = System.Guid.NewGuid()

                ' The session gets the dictionary itself so it can remove its own entry, and it is
                ' added before Start so that entry already exists once it runs.
                Session = New FtpSession(_clients, Socket, LinkID)
                SyncLock _clients
                    _clients.Add(LinkID, Session)
                End SyncLock
                Session.Start()
            Catch ex As Exception
                Continue While
            End Try
        End While
    End Sub
End Class
