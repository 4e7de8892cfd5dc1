Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The Windows-service host run as its users run it here: under mono-service, stopped by SIGTERM.
''' </summary>
Public Class WindowsServiceTests
    ''' <summary>
    ''' A copy of the host in its own folder, with the remoting port in the exe's config. Mono reads
    ''' user settings from user.config only, in a folder named after the domain's name and the SHA1 of
    ''' the exe's file URL; under mono-service given the exe's full path, that folder lies beside the exe.
    ''' </summary>
    Private Shared Function PrepareHost(ByVal Folder As String, ByVal Settings As Dictionary(Of String, String), ByVal RemotingPort As Integer) As String
        ' The host is taken from its build output, found by walking four folders up from the test
        ' assembly's own folder.
        Dim Built As String = Path.GetDirectoryName(GetType(WindowsServiceTests).Assembly.Location)
        Built = Path.GetFullPath(Path.Combine(Built, "..", "..", "..", "..", "FTPShadowWindowsService", "bin", "Debug", "net48"))
        For Each BuiltFile As String In Directory.GetFiles(Built)
            ' File.Copy is called without overwrite, so it throws if Folder already holds a file
            ' with the same name.
            File.Copy(BuiltFile, Path.Combine(Folder, Path.GetFileName(BuiltFile)))
        Next
        Dim Exe As String = Path.Combine(Folder, "FTPShadowWindowsService.exe")
        ' Both config files share this template: {0} is the section group's name and {1} its
        ' System.Configuration group class, and the single section inside is named after the
        ' settings class.
        Const Group As String = "<sectionGroup name=""{0}"" type=""System.Configuration.{1}, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089""><section name=""FTPShadowConsoleService.My.MySettings"" type=""System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"" /></sectionGroup>"
        ' The exe's config holds only RemotingPort, as an application setting; every other setting
        ' goes into user.config.
        File.WriteAllText(Exe & ".config", "<configuration><configSections>" & String.Format(Group, "applicationSettings", "ApplicationSettingsGroup") &
            "</configSections><applicationSettings><FTPShadowConsoleService.My.MySettings><setting name=""RemotingPort"" serializeAs=""String""><value>" & RemotingPort &
            "</value></setting></FTPShadowConsoleService.My.MySettings></applicationSettings></configuration>")
        Dim Hash As String = BitConverter.ToString(SHA1.Create().ComputeHash(Encoding.UTF8.GetBytes("file://" & Exe))).Replace("-", "").ToLower()
        Dim UserFolder As String = Path.Combine(Folder, "FTPShadowWindowsService.exe_Url_" & Hash)
        Directory.CreateDirectory(UserFolder)
        Dim Values As New StringBuilder
        For Each Setting As KeyValuePair(Of String, String) In Settings
            ' Keys and values are inserted verbatim, without XML escaping, so they must be plain
            ' text such as the numbers and paths this test passes.
            Values.AppendFormat("<setting name=""{0}"" serializeAs=""String""><value>{1}</value></setting>", Setting.Key, Setting.Value)
        Next
        File.WriteAllText(Path.Combine(UserFolder, "user.config"), "<configuration><configSections>" & String.Format(Group, "userSettings", "UserSettingsGroup") &
            "</configSections><userSettings><FTPShadowConsoleService.My.MySettings>" & Values.ToString & "</FTPShadowConsoleService.My.MySettings></userSettings></configuration>")
        Return Exe
    End Function

    <Fact>
    Public Sub RunsUnderMonoServiceLogsALoginAndStopsOnSigterm()
        Using Target As New TargetServer
            Dim Folder As String = NewFolder()
            Dim FtpPort As Integer = FreePort(), RemotingPort As Integer = FreePort()
            Dim Exe As String = PrepareHost(Folder, New Dictionary(Of String, String) From {
                {"ServicePort", FtpPort.ToString}, {"DBMode", "0"}, {"DBString", Path.Combine(Folder, "Settings.xml")}, {"Welcome", "Windows service."}}, RemotingPort)
            ' -l names the lock file, which the test later reads as the service's pid, and -d sets
            ' the service's working folder.
            Dim Start As New ProcessStartInfo("mono-service", "-l:" & Path.Combine(Folder, "service.lock") & " -d:" & Folder & " " & Exe)
            Start.UseShellExecute = False
            ' Only the launcher is waited on. The service keeps running as a separate process, so
            ' its start is detected by polling for the lock file.
            Process.Start(Start).WaitForExit()
            Assert.True(WaitFor(Function() File.Exists(Path.Combine(Folder, "service.lock"))))
            Dim ServicePid As Integer = CInt(File.ReadAllText(Path.Combine(Folder, "service.lock")).Trim())
            ' The Finally block sends SIGTERM even when an assertion fails, so a failed test does
            ' not leave the service listening.
            Try
                Assert.True(WaitFor(Function() CanConnect(FtpPort) AndAlso CanConnect(RemotingPort)), "the service did not listen")

                ' The manager reads its settings and stores a user.
                Dim Remote As ManagementInterface.ManagementInterface = RemotingTests.Manager(HostPort:=RemotingPort)
                ' These are filled in by Setting_Get, and the initial values only satisfy definite
                ' assignment.
                Dim DBMode As Integer, DBString As String = "", ServiceIP As String = "", ServicePort As Integer, Welcome As String = ""
                Remote.Setting_Get(DBMode, DBString, ServiceIP, ServicePort, Welcome)
                Assert.Equal(FtpPort, ServicePort)
                Assert.Equal("Windows service.", Welcome)
                ' The user alice is linked to the test target's address, port and credentials.
                Assert.True(Remote.DB_Insert("alice", "j+GLPUCuPCmHVMuw4o7l4Y==", "127.0.0.1", Target.Port, TargetServer.User, TargetServer.Password, "/", "", False, False, 0, 0, True, IPAddress.Parse("0.0.0.0")))

                ' A 230 reply to PASS shows the login succeeded.
                Using Client As New FtpClient(FtpPort)
                    Client.Send("USER alice")
                    Assert.StartsWith("230", Client.Send("PASS pw"))
                    Client.Send("QUIT")
                End Using
            Finally
                Process.Start("kill", "-TERM " & ServicePid).WaitForExit()
            End Try
            ' Both the FTP port and the remoting port must close before the log is checked.
            Assert.True(WaitFor(Function() Not CanConnect(FtpPort) AndAlso Not CanConnect(RemotingPort)), "the service did not stop")
            Dim Log As String() = File.ReadAllLines(Path.Combine(Folder, "FTPShadowWindowsService.log"))
            ' Each entry is a prefix of a log line after its first 14 characters. Entries must
            ' appear in this order, and other lines may fall between them.
            Dim Expected As String() = {" Service starting...", " Service started.", " Event:Connect; Data:FTP Command Port: 127.0.0.1:", " Event:Login; Data:UserID:alice; LinkID:", " Event:RemoteLogin;", " Event:Disconnect; Data:User Quit; LinkID:", " Service stopping...", " Service stopped."}
            Dim Line As Integer = 0
            For Each Text As String In Expected
                ' Line is never reset, so each search resumes where the last one matched. A line
                ' that matched is not skipped, so two consecutive entries could match the same
                ' line.
                Do Until Log(Line).Substring(14).StartsWith(Text)
                    Line += 1
                    Assert.True(Line < Log.Length, "the log lacks """ & Text & """")
                Loop
                ' The matched line must begin with 14 digits and a space, which is exactly the
                ' part Substring(14) dropped.
                Assert.Matches("^\d{14} ", Log(Line))
            Next
        End Using
    End Sub
End Class
