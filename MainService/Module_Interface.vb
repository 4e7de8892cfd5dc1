''' <summary>
''' Exposes the service to a management front end: starting and stopping it, reading and writing
''' settings, listing and disconnecting online users, editing user accounts and blocked addresses,
''' and receiving log events. Service_Working records whether ServiceHost.Start last succeeded, and
''' calls that need the listener or user counter check it first, returning Nothing or False when it
''' is off. Setters write into SettingExchange, call RaiseNeedSave, then refresh the running parts
''' that depend on the changed values. Database and block calls go straight to the store or
''' IpBlocker without checking the flag.
''' </summary>
Public Module Module_Interface
    Private Service_Working As Boolean = False 'ฟังก์ชั่นเซิร์ฟเวอร์
    Public Function Service_Start() As Boolean
        ' A second start while running returns True without starting anything again.
        If Service_Working = True Then Return True
        ' Taking Start's result means a failed start leaves the flag False, so a later call tries
        ' again.
        Service_Working = ServiceHost.Start()
        Return Service_Working
    End Function

    Public Sub Service_Stop()
        ' Stopping while not running does nothing, which keeps ServiceHost.Stop from running
        ' without the objects Start creates.
        If Service_Working = False Then Exit Sub
        ServiceHost.Stop()
        Service_Working = False
    End Sub

    Public ReadOnly Property Service_Status() As Boolean
        Get
            Return Service_Working
        End Get
    End Property

    Public Sub Reg_Load(ByVal Key As String)
        SettingExchange.Reg = Key

        'Save settings
        SettingExchange.RaiseNeedSave()

        'update online modules
        If Service_Working = False Then Exit Sub

        ' Only reached while running; when stopped, ServiceHost.Start does this same reload and
        ' welcome on its next run.
        ServerOptions.Load()
        Broadcaster.SendWelcome(SettingExchange.Welcome)
    End Sub

    ''' <summary>
    ''' Unlike Reg_Load, it reinitializes the store and resends the welcome even while stopped; the
    ''' new port is only used when ServiceHost.Start next builds the listener.
    ''' </summary>
    Public Sub Setting_Set(ByVal DBMode As Integer, ByVal DBString As String,
                           ByVal ServiceIP As String, ByVal ServicePort As Integer,
                           ByVal WelcomeText As String)
        SettingExchange.DBMode = DBMode
        SettingExchange.DBString = DBString
        SettingExchange.ServiceIP = ServiceIP
        SettingExchange.ServicePort = ServicePort
        SettingExchange.Welcome = WelcomeText

        'Save settings
        SettingExchange.RaiseNeedSave()

        'update online modules
        StoreFactory.InitializeStore()
        Broadcaster.SendWelcome(SettingExchange.Welcome)
    End Sub

    ''' <summary>
    ''' Reads SettingExchange directly, so it works whether or not the service is running.
    ''' </summary>
    Public Sub Setting_Get(ByRef DBMode As Integer, ByRef DBString As String,
                           ByRef ServiceIP As String, ByRef ServicePort As Integer,
                           ByRef WelcomeText As String)
        DBMode = SettingExchange.DBMode
        DBString = SettingExchange.DBString
        ServiceIP = SettingExchange.ServiceIP
        ServicePort = SettingExchange.ServicePort
        WelcomeText = SettingExchange.Welcome
    End Sub

    '------------------------สถานะออนไลน์---------------------
    Public Function Online_List() As ManagementInterface.StructureModule.ListOfUserInfoStructureWithGUID
        If Service_Working = False Then Return Nothing
        Try
            Dim KeyArray() As Guid
            If ServiceHost._userServer.Users.Count = 0 Then
                Return Nothing
            Else
                ReDim KeyArray(0 To ServiceHost._userServer.Users.Keys.Count - 1)
                ServiceHost._userServer.Users.Keys.CopyTo(KeyArray, 0)
            End If

            Dim Res As New ManagementInterface.StructureModule.ListOfUserInfoStructureWithGUID
            Dim I As Integer
            Dim LinkID As Guid
            Dim Out As ManagementInterface.StructureModule.UserInfoStructureWithGUID
            For I = 0 To KeyArray.Length - 1
                LinkID = KeyArray(I)
                If ServiceHost._userServer.Users.ContainsKey(LinkID) = True Then
                    ' Resets every field of the structure so nothing from the previous user
                    ' carries over.
                    Out = Nothing
                    Out.LinkID = LinkID
                    Out.IP = ServiceHost._userServer.Users.Item(LinkID).IP
                    Out.Name = ServiceHost._userServer.Users.Item(LinkID).Name
                    Res.Add(Out)
                End If
            Next

            KeyArray = Nothing
            Return Res
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' False when the service is off or no session has this ID.
    ''' </summary>
    Public Function Online_Kill(ByVal LinkID As Guid) As Boolean
        If Service_Working = False Then Return False

        Return ServiceHost._connectionListener.KillClient(LinkID)
    End Function

    '------------------------Database---------------------
    Public Function DB_Read() As DataSet
        ' Database calls need StoreFactory.InitializeStore to have run, which ServiceHost.Start
        ' and Setting_Set both do.
        Return StoreFactory.Store.Read()
    End Function

    Public Function DB_Update(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As Net.IPAddress) As Boolean
        Return StoreFactory.Store.Update(UserName, PasswordHashed, Domain, Port, AccessID, AccessPass, Path, LimitExt, ReadOnlyMode, Redirect, MaxCount, MaxCountPerIP, Enabled, LocalIP)
    End Function

    Public Function DB_Insert(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As Net.IPAddress) As Boolean
        Return StoreFactory.Store.Insert(UserName, PasswordHashed, Domain, Port, AccessID, AccessPass, Path, LimitExt, ReadOnlyMode, Redirect, MaxCount, MaxCountPerIP, Enabled, LocalIP)
    End Function

    Public Function DB_Delete(ByVal UserName As String) As Boolean
        Return StoreFactory.Store.Delete(UserName)
    End Function

    '------------------------Logs---------------------
    Public Event LogRaised(ByVal Time As Date, ByVal EventClass As EventClassEnum, ByVal Data As String, ByVal LinkID As Guid)
    ''' <summary>
    ''' RaiseEvent is synchronous, so handlers run on whatever thread called PublishEvent; Time is
    ''' the local Now at that moment.
    ''' </summary>
    Friend Sub OnLogRaised(ByVal EventClass As EventClassEnum, ByVal Data As String, ByVal LinkID As Guid)
        RaiseEvent LogRaised(Now, EventClass, Data, LinkID)
    End Sub

    '------------------------เลื่อนชั้นลบ IP ถาวร---------------------
    Public Function Block_Read() As ManagementInterface.StructureModule.ListOfIP
        ' Permanent blocks are kept in the store, temporary ones in IpBlocker below.
        Return StoreFactory.Store.Block_Read()
    End Function

    Public Function Block_Delete(ByVal IP As System.Net.IPAddress) As Boolean
        Return StoreFactory.Store.Block_Delete(IP)
    End Function

    Public Function Block_Insert(ByVal IP As System.Net.IPAddress) As Boolean
        Return StoreFactory.Store.Block_Insert(IP)
    End Function

    '------------------------เลื่อนชั้นลบ IP ชั่วคราว---------------------
    Public Function Block_Get_Temp() As ManagementInterface.StructureModule.ListOfTempBlock
        Return IpBlocker.GetTempBlocks()
    End Function
    Public Sub Block_Remove_Temp(ByVal IP As System.Net.IPAddress)
        IpBlocker.Unblock(IP)
    End Sub

    '------------------------เลื่อนชั้นบล็อค---------------------
    Public Sub Block_Setting_Get(ByRef Block_TryLink_MaxTries As Integer,
                                  ByRef Block_TryLink_MinTime As Integer,
                                  ByRef Block_TryLink_BlockTime As Integer,
                                  ByRef Block_TryPassword_MaxTries As Integer,
                                  ByRef Block_TryPassword_MinTime As Integer,
                                  ByRef Block_TryPassword_BlockTime As Integer)
        ' Two groups of three: the limits for repeated connection attempts and for repeated
        ' password attempts.
        Block_TryLink_MaxTries = SettingExchange.Block_TryLink_MaxTries
        Block_TryLink_MinTime = SettingExchange.Block_TryLink_MinTime
        Block_TryLink_BlockTime = SettingExchange.Block_TryLink_BlockTime

        Block_TryPassword_MaxTries = SettingExchange.Block_TryPassword_MaxTries
        Block_TryPassword_MinTime = SettingExchange.Block_TryPassword_MinTime
        Block_TryPassword_BlockTime = SettingExchange.Block_TryPassword_BlockTime
    End Sub

    Public Sub Block_Setting_Set(ByVal Block_TryLink_MaxTries As Integer,
                               ByVal Block_TryLink_MinTime As Integer,
                               ByVal Block_TryLink_BlockTime As Integer,
                               ByVal Block_TryPassword_MaxTries As Integer,
                               ByVal Block_TryPassword_MinTime As Integer,
                               ByVal Block_TryPassword_BlockTime As Integer)

        ' The values are saved at once through RaiseNeedSave; nothing here reloads the running
        ' service.
        SettingExchange.Block_TryLink_MaxTries = Block_TryLink_MaxTries
        SettingExchange.Block_TryLink_MinTime = Block_TryLink_MinTime
        SettingExchange.Block_TryLink_BlockTime = Block_TryLink_BlockTime

        SettingExchange.Block_TryPassword_MaxTries = Block_TryPassword_MaxTries
        SettingExchange.Block_TryPassword_MinTime = Block_TryPassword_MinTime
        SettingExchange.Block_TryPassword_BlockTime = Block_TryPassword_BlockTime

        'Save settings
        SettingExchange.RaiseNeedSave()
    End Sub
End Module
