Imports System.Net

Module IpWhitelist
    Public AllowedIps As List(Of IPAddress)

    Public Sub Reload()
        ' The list is emptied before reading, so if nothing is loaded, no address is allowed.
        AllowedIps.Clear()
        Dim LoadedList As ManagementInterface.StructureModule.ListOfIP = StoreFactory.Store.Block_Read()
        If LoadedList Is Nothing Then Exit Sub
        For Each CurrentIP As IPAddress In LoadedList : AllowedIps.Add(CurrentIP) : Next
        LoadedList.Clear()
    End Sub

    Public Function IsAllowed(ByVal _IP As IPAddress) As Boolean
        ' IPAddress compares by address value.
        Return AllowedIps.Contains(_IP)
    End Function

End Module
