Imports System.Net
Imports ManagementInterface
Imports System.IO
Imports MainService
Imports System.Runtime.Remoting.Messaging

''' <summary>
''' Exposes the service's management operations to remote clients. Every member except AuthData,
''' KeepAlive and Reg_Get first reads Authed. When Authed is false, the member returns False or
''' Nothing, or simply exits. Otherwise it forwards its arguments unchanged to Module_Interface and
''' hands back that result. A client must therefore call AuthData with the configured key before
''' anything else, and keep using the same logical call context, because the key is looked up there
''' on each call rather than kept in the object.
''' </summary>
Public Class Class_RemotingServer
    Inherits MarshalByRefObject
    Implements ManagementInterface.ManagementInterface

    ''' <summary>
    ''' The object is one for all clients, so the key a client gave to AuthData travels in that
    ''' client's call context (it flows back to the caller and then rides on each of its calls).
    ''' </summary>
    Private ReadOnly Property Authed As Boolean
        Get
            ' LogicalGetData returns Nothing when this caller never called AuthData, and
            ' String.Equals(Object) gives False for Nothing or for a non-string. The match is
            ' exact and case-sensitive: with a setting of "abc", a client that sent "ABC" stays
            ' unauthenticated.
            Return My.Settings.AuthData.Equals(CallContext.LogicalGetData("AuthData"))
        End Get
    End Property

    Public Function DB_Delete(ByVal UserName As String) As Boolean Implements ManagementInterface.ManagementInterface.DB_Delete
        ' A False here means either an unauthenticated caller or a failed delete, and the caller
        ' cannot tell the two apart.
        If Not Authed Then Return False
        If Not Module_Interface.DB_Delete(UserName) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' All fourteen values pass through as given, with no validation. PasswordHashed goes on
    ''' exactly as the client sent it, because nothing here hashes it.
    ''' </summary>
    Public Function DB_Insert(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As System.Net.IPAddress) As Boolean Implements ManagementInterface.ManagementInterface.DB_Insert
        If Not Authed Then Return False
        If Not Module_Interface.DB_Insert(UserName, PasswordHashed, Domain, Port, AccessID, AccessPass, Path, LimitExt, ReadOnlyMode, Redirect, MaxCount, MaxCountPerIP, Enabled, LocalIP) Then Return False
        Return True
    End Function

    Public Function DB_Read() As System.Data.DataSet Implements ManagementInterface.ManagementInterface.DB_Read
        ' Unauthenticated callers get Nothing rather than an exception, so clients must check for
        ' Nothing before reading the data set.
        If Not Authed Then Return Nothing
        Return Module_Interface.DB_Read
    End Function

    Public Function DB_Update(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As System.Net.IPAddress) As Boolean Implements ManagementInterface.ManagementInterface.DB_Update
        If Not Authed Then Return False
        ' This is the same pass-through as DB_Insert. Whether an unknown user name counts as a
        ' failure is decided by Module_Interface, not here.
        If Not Module_Interface.DB_Update(UserName, PasswordHashed, Domain, Port, AccessID, AccessPass, Path, LimitExt, ReadOnlyMode, Redirect, MaxCount, MaxCountPerIP, Enabled, LocalIP) Then Return False
        Return True
    End Function

    Public Function Online_Kill(ByVal LinkID As System.Guid) As Boolean Implements ManagementInterface.ManagementInterface.Online_Kill
        If Not Authed Then Return False
        If Not Module_Interface.Online_Kill(LinkID) Then Return False
        Return True
    End Function

    Public Function Online_List() As StructureModule.ListOfUserInfoStructureWithGUID Implements ManagementInterface.ManagementInterface.Online_List
        If Not Authed Then Return Nothing
        Return Module_Interface.Online_List
    End Function

    Public Sub Reg_Load(ByVal Key As String) Implements ManagementInterface.ManagementInterface.Reg_Load
        ' A Sub has no return value, so an unauthenticated call is silently ignored and the client
        ' sees no error.
        If Not Authed Then Exit Sub
        Module_Interface.Reg_Load(Key)
    End Sub

    Public Function Service_Start() As Boolean Implements ManagementInterface.ManagementInterface.Service_Start
        If Not Authed Then Return False
        If Not Module_Interface.Service_Start() Then Return False
        Return True
    End Function

    Public Sub Service_Stop() Implements ManagementInterface.ManagementInterface.Service_Stop
        If Not Authed Then Exit Sub
        Module_Interface.Service_Stop()
    End Sub

    Public Sub Setting_Set(ByVal DBMode As Integer, ByVal DBString As String, ByVal ServiceIP As String, ByVal ServicePort As Integer, ByVal WelcomeText As String) Implements ManagementInterface.ManagementInterface.Setting_Set
        If Not Authed Then Exit Sub
        Module_Interface.Setting_Set(DBMode, DBString, ServiceIP, ServicePort, WelcomeText)
    End Sub

    Public Sub Setting_Get(ByRef DBMode As Integer, ByRef DBString As String, ByRef ServiceIP As String, ByRef ServicePort As Integer, ByRef WelcomeText As String) Implements ManagementInterface.ManagementInterface.Setting_Get
        ' ByRef arguments are marshalled back to the client, so when the check fails the client
        ' receives the same values it sent rather than the server's settings.
        If Not Authed Then Exit Sub
        Module_Interface.Setting_Get(DBMode, DBString, ServiceIP, ServicePort, WelcomeText)
    End Sub

    Public Function AuthData(ByVal Data As String) As Boolean Implements ManagementInterface.ManagementInterface.AuthData
        ' The key is stored before it is checked. Any later call with a wrong key therefore
        ' replaces a correct one and logs this caller out until it sends the right key again.
        CallContext.LogicalSetData("AuthData", Data)
        Return Authed
    End Function

    ''' <summary>
    ''' This member has no check and no body. A successful call only shows that the channel and the
    ''' object can be reached.
    ''' </summary>
    Public Sub KeepAlive() Implements ManagementInterface.ManagementInterface.KeepAlive
    End Sub

    Public Function Service_Status() As Boolean Implements ManagementInterface.ManagementInterface.Service_Status
        If Not Authed Then Return False
        If Not Module_Interface.Service_Status Then Return False
        Return True
    End Function

    Public Function Block_Delete(ByVal IP As System.Net.IPAddress) As Boolean Implements ManagementInterface.ManagementInterface.Block_Delete
        If Not Authed Then Return False
        ' Returns Module_Interface's result directly, which has the same effect as the If ...
        ' Return False / Return True pattern used in the members above.
        Return Module_Interface.Block_Delete(IP)
    End Function

    Public Function Block_Get_Temp() As StructureModule.ListOfTempBlock Implements ManagementInterface.ManagementInterface.Block_Get_Temp
        If Not Authed Then Return Nothing
        Return Module_Interface.Block_Get_Temp
    End Function

    Public Function Block_Insert(ByVal IP As System.Net.IPAddress) As Boolean Implements ManagementInterface.ManagementInterface.Block_Insert
        If Not Authed Then Return False
        Return Module_Interface.Block_Insert(IP)
    End Function

    Public Function Block_Read() As StructureModule.ListOfIP Implements ManagementInterface.ManagementInterface.Block_Read
        If Not Authed Then Return Nothing
        Return Module_Interface.Block_Read
    End Function

    Public Sub Block_Remove_Temp(ByVal IP As System.Net.IPAddress) Implements ManagementInterface.ManagementInterface.Block_Remove_Temp
        If Not Authed Then Exit Sub
        Module_Interface.Block_Remove_Temp(IP)
    End Sub

    Public Sub Block_Setting_Get(ByRef Block_TryLink_MaxTries As Integer, ByRef Block_TryLink_MinTime As Integer, ByRef Block_TryLink_BlockTime As Integer, ByRef Block_TryPassword_MaxTries As Integer, ByRef Block_TryPassword_MinTime As Integer, ByRef Block_TryPassword_BlockTime As Integer) Implements ManagementInterface.ManagementInterface.Block_Setting_Get
        ' As with Setting_Get, a failed check leaves the six ByRef values as the client sent them.
        If Not Authed Then Exit Sub
        Module_Interface.Block_Setting_Get(Block_TryLink_MaxTries, Block_TryLink_MinTime, Block_TryLink_BlockTime, Block_TryPassword_MaxTries, Block_TryPassword_MinTime, Block_TryPassword_BlockTime)
    End Sub

    Public Sub Block_Setting_Set(ByVal Block_TryLink_MaxTries As Integer, ByVal Block_TryLink_MinTime As Integer, ByVal Block_TryLink_BlockTime As Integer, ByVal Block_TryPassword_MaxTries As Integer, ByVal Block_TryPassword_MinTime As Integer, ByVal Block_TryPassword_BlockTime As Integer) Implements ManagementInterface.ManagementInterface.Block_Setting_Set
        ' The values reach Module_Interface unchecked, so any range rules for tries and times are
        ' enforced there or not at all.
        If Not Authed Then Exit Sub
        Module_Interface.Block_Setting_Set(Block_TryLink_MaxTries, Block_TryLink_MinTime, Block_TryLink_BlockTime, Block_TryPassword_MaxTries, Block_TryPassword_MinTime, Block_TryPassword_BlockTime)
    End Sub

    Public Function Reg_Get() As String Implements ManagementInterface.ManagementInterface.Reg_Get
        ' Unlike the other members, this one needs no AuthData call. It also reads the stored Reg
        ' setting straight from My.Settings instead of asking Module_Interface.
        Return My.Settings.Reg
    End Function

End Class
