Imports System.Net

Module PermanentBlockList
    Public BlockedIps As List(Of IPAddress)

    Public Sub Reload()
        ' The list is emptied before reading, so if nothing is loaded, no address is blocked.
        BlockedIps.Clear()
        Dim LoadedList As ManagementInterface.StructureModule.ListOfIP = StoreFactory.Store.Block_Read()
        If LoadedList Is Nothing Then Exit Sub
        For Each CurrentIP As IPAddress In LoadedList : BlockedIps.Add(CurrentIP) : Next
        LoadedList.Clear()
    End Sub

    Public Function IsBlocked(ByVal _IP As IPAddress) As Boolean
        ' IPAddress compares by address value.
        Return BlockedIps.Contains(_IP)
    End Function

End Module
