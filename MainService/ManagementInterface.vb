Imports System.Net

Namespace Global.ManagementInterface

    ''' <summary>
    ''' What the manager calls on the service over .NET Remoting (tcp://ServerName:RemotingPort/FTPShadow2).
    ''' </summary>
    Public Interface ManagementInterface
        Function AuthData(ByVal Data As String) As Boolean
        Sub KeepAlive()
        ''' <summary>
        ''' DataSet is serializable, so the caller receives a copy of the data, not a live
        ''' connection.
        ''' </summary>
        Function DB_Read() As DataSet
        ''' <summary>
        ''' DB_Insert and DB_Update take the same fourteen parameters in the same order. A change to
        ''' one list has to be matched in the other, in each implementation and in each caller.
        ''' </summary>
        Function DB_Insert(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As IPAddress) As Boolean
        Function DB_Update(ByVal UserName As String, ByVal PasswordHashed As String, ByVal Domain As String, ByVal Port As Integer, ByVal AccessID As String, ByVal AccessPass As String, ByVal Path As String, ByVal LimitExt As String, ByVal ReadOnlyMode As Boolean, ByVal Redirect As Boolean, ByVal MaxCount As Integer, ByVal MaxCountPerIP As Integer, ByVal Enabled As Boolean, ByVal LocalIP As IPAddress) As Boolean
        Function DB_Delete(ByVal UserName As String) As Boolean
        Function Online_List() As StructureModule.ListOfUserInfoStructureWithGUID
        ''' <summary>
        ''' The Guid is the LinkID from an Online_List entry. It identifies one connection even when
        ''' several share an address.
        ''' </summary>
        Function Online_Kill(ByVal LinkID As Guid) As Boolean
        Sub Reg_Load(ByVal Key As String)
        Function Reg_Get() As String
        Function Service_Start() As Boolean
        Sub Service_Stop()
        Function Service_Status() As Boolean
        Sub Setting_Set(ByVal DBMode As Integer, ByVal DBString As String, ByVal ServiceIP As String, ByVal ServicePort As Integer, ByVal WelcomeText As String)
        ''' <summary>
        ''' Values come back through the ByRef parameters, in the same order that Setting_Set takes
        ''' them.
        ''' </summary>
        Sub Setting_Get(ByRef DBMode As Integer, ByRef DBString As String, ByRef ServiceIP As String, ByRef ServicePort As Integer, ByRef WelcomeText As String)
        Function Block_Read() As StructureModule.ListOfIP
        Function Block_Insert(ByVal IP As IPAddress) As Boolean
        Function Block_Delete(ByVal IP As IPAddress) As Boolean
        ''' <summary>
        ''' Each entry pairs an address with the time its temporary block ends.
        ''' </summary>
        Function Block_Get_Temp() As StructureModule.ListOfTempBlock
        Sub Block_Remove_Temp(ByVal IP As IPAddress)
        ''' <summary>
        ''' The six values are the link MaxTries, MinTime and BlockTime, then the same three for
        ''' passwords. Block_Setting_Set takes them in this same order.
        ''' </summary>
        Sub Block_Setting_Get(ByRef Block_TryLink_MaxTries As Integer, ByRef Block_TryLink_MinTime As Integer, ByRef Block_TryLink_BlockTime As Integer, ByRef Block_TryPassword_MaxTries As Integer, ByRef Block_TryPassword_MinTime As Integer, ByRef Block_TryPassword_BlockTime As Integer)
        Sub Block_Setting_Set(ByVal Block_TryLink_MaxTries As Integer, ByVal Block_TryLink_MinTime As Integer, ByVal Block_TryLink_BlockTime As Integer, ByVal Block_TryPassword_MaxTries As Integer, ByVal Block_TryPassword_MinTime As Integer, ByVal Block_TryPassword_BlockTime As Integer)
    End Interface

    ''' <summary>
    ''' The lists and items that cross .NET Remoting between the service and the manager.
    ''' </summary>
    Public Module StructureModule

        ''' <summary>
        ''' Serializable lets the list be copied by value across Remoting. Without it, passing the
        ''' list to the other side fails.
        ''' </summary>
        <Serializable()>
        Public Class ListOfIP
            Inherits List(Of IPAddress)
        End Class

        ''' <summary>
        ''' Plain fields in a serializable structure are copied whole, so the manager sees a
        ''' snapshot.
        ''' </summary>
        <Serializable()>
        Public Structure TempBlockItemStructure
            Public IP As IPAddress
            Public UnblockTime As Date
        End Structure

        <Serializable()>
        Public Class ListOfTempBlock
            Inherits List(Of TempBlockItemStructure)
        End Class

        <Serializable()>
        Public Structure UserInfoStructureWithGUID
            ''' <summary>
            ''' LinkID is what Online_Kill takes to end this one connection.
            ''' </summary>
            Public LinkID As Guid
            Public IP As IPAddress
            Public Name As String
        End Structure

        <Serializable()>
        Public Class ListOfUserInfoStructureWithGUID
            Inherits List(Of UserInfoStructureWithGUID)
        End Class

    End Module

End Namespace
