Imports MainService

''' <summary>
''' The service started and stopped through Module_Interface, as both hosts do.
''' </summary>
Public Class ServiceTests
    ''' <summary>
    ''' Checks that Module_Interface.Service_Start and Service_Stop open and close the listener and
    ''' report the status, and that an unreadable XML settings file makes Service_Start fail without
    ''' overwriting that file. The first test lets ProxyService start and stop the service; the
    ''' second sets SettingExchange itself and calls Start and Stop directly.
    ''' </summary>
    <Fact>
    Public Sub StartServesWelcomeAndStopClosesThePort()
        Dim Port As Integer
        Using Service As New ProxyService
            Port = Service.Port
            Using Client As FtpClient = Service.Connect()
                Assert.EndsWith("220 You are welcome.", Client.Welcome)
            End Using
            Assert.True(Module_Interface.Service_Status)
        End Using
        ' Disposing ProxyService stopped the service, which is why the port was copied out
        ' earlier.
        Assert.False(Module_Interface.Service_Status)
        Assert.False(CanConnect(Port))
    End Sub

    <Fact>
    Public Sub SettingsFileThatDoesNotReadStopsTheStartAndIsKept()
        SettingExchange.DBMode = SettingExchange.DB_Mode.XML
        SettingExchange.DBString = IO.Path.Combine(NewFolder(), "Settings.xml")
        SettingExchange.ServicePort = FreePort()
        IO.File.WriteAllText(SettingExchange.DBString, "not a data set")
        Dim Started As Boolean = Module_Interface.Service_Start()
        Module_Interface.Service_Stop()
        Assert.False(Started)
        Assert.Equal("not a data set", IO.File.ReadAllText(SettingExchange.DBString))
    End Sub
End Class
