''' <summary>
''' Lists the event kinds the service reports and passes each published event to Module_Interface,
''' which adds the time and raises LogRaised.
''' </summary>
Public Module Module_Event
    Public Enum EventClassEnum
        Connect
        Login
        RemoteLogin
        Disconnect
        Login_Failed
        Login_Limited
        RemoteLogin_Failed
        RemoteConnect_Failed
    End Enum

    Friend Sub PublishEvent(ByVal EventClass As EventClassEnum, ByVal Data As String, ByVal LinkID As Guid)
        Module_Interface.OnLogRaised(EventClass, Data, LinkID)
    End Sub
End Module
