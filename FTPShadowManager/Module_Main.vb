Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp


''' <summary>
''' Connects to a remoting management service over TCP, authenticates with the stored data, then
''' shows the main form modally.
''' </summary>
Module Module_Main

    Public RemotingObject As ManagementInterface.ManagementInterface

    Sub Main()

        ' Port 0 lets the system pick a free local port.
        ChannelServices.RegisterChannel(New TcpChannel(0), False)

        'Auth key here
        Dim AuthData As String = My.Settings.AuthData

        'Remoting configs
        Dim ServerName As String = My.Settings.ServerName
        If ServerName = "" Then ServerName = "localhost"

        'Remoting object initialize
        RemotingObject = Activator.GetObject(GetType(ManagementInterface.ManagementInterface), "tcp://" & ServerName & ":" & My.Settings.RemotingPort.ToString & "/FTPShadow2")

        'Auth
        Try
            ' GetObject only builds a proxy, so this is the first real contact; rejection and
            ' connection failure both end the program.
            If RemotingObject.AuthData(AuthData) = False Then Throw New Exception
        Catch ex As Exception
            MsgBox("Cannot connect to service.")
            End
        End Try

        Dim F As New MainForm
        F.ShowDialog()
    End Sub

End Module
