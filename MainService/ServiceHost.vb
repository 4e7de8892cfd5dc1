''' <summary>
''' Starts and stops the service's parts in order and holds the listener and user counter that
''' Module_Interface reads. Start initializes the store and filter, builds both objects, loads
''' options, sends the welcome, starts an hourly check thread and only then listens. If listening
''' fails, it tears all of that down again. Stop reverses the sequence.
''' </summary>
Friend Module ServiceHost
    Public _connectionListener As ConnectionListener
    Public _userServer As UserCount
    Public _lastResetDate As DateTime
    Private DailyResetThread As Threading.Thread

    Public Function Start() As Boolean
        Try
            'Setting
            StoreFactory.InitializeStore()
            AddressFilter.Initialize()
            _connectionListener = New ConnectionListener
            _userServer = New UserCount
            ServerOptions.Load()
            Broadcaster.SendWelcome(SettingExchange.Welcome)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return False
        End Try


        'Make daily reset thread
        DailyResetThread = New Threading.Thread(AddressOf DailyResetTask)
        ' This thread is not marked background, so Stop and the failure path below abort it
        ' themselves.
        DailyResetThread.Start()

        'Start
        If _connectionListener.TryListen(New Net.IPEndPoint(Net.IPAddress.Any, SettingExchange.ServicePort)) = False Then
            _userServer.Close()

            DailyResetThread.Abort()
            DailyResetThread = Nothing
            _connectionListener = Nothing
            _userServer = Nothing

            Return False
        End If
        _userServer.Start()
        Console.WriteLine("Service Port: " & SettingExchange.ServicePort.ToString())
        Return True
    End Function

    ''' <summary>
    ''' _userServer.Close is called without a check, so Stop needs a prior successful Start;
    ''' Module_Interface only calls it when its flag is set.
    ''' </summary>
    Public Sub [Stop]()
        _userServer.Close()

        'terminate thread and reset
        If DailyResetThread IsNot Nothing Then
            DailyResetThread.Abort()
            DailyResetThread = Nothing
        End If
        If _connectionListener IsNot Nothing Then
            _connectionListener.Shutdown()
            _connectionListener = Nothing
        End If
        AddressFilter.Shutdown()
        _userServer = Nothing
    End Sub

    ''' <summary>
    ''' Wakes once an hour, after sixty one-minute sleeps, and reloads options and resends the
    ''' welcome whenever the day of month differs from that of _lastResetDate.
    ''' </summary>
    Private Sub DailyResetTask()
        'daily reset
        Dim LoopMinutes As Integer = 0
        While True
            If _lastResetDate.Day = Now.Day Then
                'not the time to reset
                LoopMinutes = 0
            Else
                ' A reload that fails must not end the whole process.
                Try
                    ServerOptions.Load()
                    Broadcaster.SendWelcome(SettingExchange.Welcome)
                Catch ex As Exception
                End Try
                LoopMinutes = 0
            End If

            'check again after 60 minutes
            Do
                'sleep flow for 60 seconds
                Threading.Thread.Sleep(60000)

                'move clock to next minutes
                LoopMinutes += 1
            Loop Until LoopMinutes > 59
        End While
    End Sub
End Module
