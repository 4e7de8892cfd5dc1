Imports MainService
Imports System.Net.Sockets
Imports System.Runtime.Remoting

''' <summary>
''' Runs the FTP service as a console program. It loads the saved settings, routes the service's log
''' events to the console and starts the service, then opens the remoting endpoint and waits for a
''' key press before stopping the service. Setting_Load runs first so the shared values it fills are
''' in place when Service_Start is called. Console lines are prefixed with a 14-digit local
''' timestamp, year through second.
''' </summary>
Module Module1

    Sub Main()
        Module_Settings.Setting_Load()
        AddHandler Module_Interface.LogRaised, AddressOf LogRaised

        Console.WriteLine(Now.ToString("yyyyMMddHHmmss") & " Service starting...")
        If Not Module_Interface.Service_Start Then
            Console.WriteLine(Now.ToString("yyyyMMddHHmmss") & " Service starting failed.")
        Else
            Console.WriteLine(Now.ToString("yyyyMMddHHmmss") & " Service started.")
        End If

        Console.WriteLine(Now.ToString("yyyyMMddHHmmss") & " Press any key to stop service.")

        ' The endpoint is opened whether or not the start succeeded, so a remote client can still
        ' call Service_Start.
        RemotingServer()

        Console.ReadKey()
        Console.WriteLine(Now.ToString("yyyyMMddHHmmss") & " Service stopping...")
        Module_Interface.Service_Stop()
        Console.WriteLine(Now.ToString("yyyyMMddHHmmss") & " Service stopped.")

    End Sub

    Private Sub RemotingServer()
        Try
            Dim Channel As New System.Runtime.Remoting.Channels.Tcp.TcpChannel(My.Settings.RemotingPort)
            System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(Channel, False)
            ' Singleton mode serves every client from one shared instance at the URI FTPShadow2 on
            ' RemotingPort.
            System.Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(GetType(Class_RemotingServer), "FTPShadow2", System.Runtime.Remoting.WellKnownObjectMode.Singleton)
        Catch
            Console.WriteLine("Cannot listen on management port.")
            ' After this failure the program keeps running without remote management and still
            ' stops the service on a key press.
            Exit Sub
        End Try
    End Sub

    Sub LogRaised(ByVal Time As Date, ByVal EventClass As Module_Event.EventClassEnum, ByVal Data As String, ByVal LinkID As Guid)
        ' The line is stamped with Now rather than the event's Time argument. The "N" format
        ' prints the GUID as 32 hex digits without hyphens.
        Console.WriteLine(Now.ToString("yyyyMMddHHmmss") & " Event:" & EventClass.ToString & "; Data:" & Data & "; LinkID:" & LinkID.ToString("N"))
    End Sub

End Module
