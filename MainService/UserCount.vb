' Keeps a registry of live sessions keyed by ID. For each user name it also keeps a total session
' count and a count per address, so callers can ask how many sessions a name has. AddUser records
' a session and raises both counts. RemoveUser undoes that at once and also queues the ID for the
' background thread started by Start, which repeats the removal for any queued ID still present.
' Both dictionaries are changed here only under the Users lock, and Close stops the thread before
' clearing them.
Imports System.Net
Imports System.Threading

''' <summary>
''' Tracks sessions by ID, and for each user name counts its sessions in total and for each address.
''' Session threads and the maintenance thread change it at once, so each member here takes SyncLock Users.
''' </summary>
Public NotInheritable Class UserCount
    ''' <summary>
    ''' This public field is also the lock object that guards all state in the class.
    ''' </summary>
    Public Users As New Dictionary(Of Guid, UserInfoStructure)
    Private UserNameCount As New Dictionary(Of String, CountClass)
    Private MaintenanceThread As Thread
    ''' <summary>
    ''' IDs passed to RemoveUser wait here, and Maintenance takes one off per pass.
    ''' </summary>
    Private MaintenanceQueue As New Queue(Of Guid)

    Public Sub Start()
        MaintenanceThread = New Thread(AddressOf Maintenance)
        MaintenanceThread.Start()
    End Sub

    Public Sub Close()
        ' Maintenance loops without end, so this abort is what stops it.
        MaintenanceThread.Abort()
        MaintenanceThread = Nothing
        SyncLock Users
            Users.Clear()
            UserNameCount.Clear()
        End SyncLock
    End Sub

    Private Sub Maintenance()
        Do
            ' Count is read before the lock is taken. A non-empty queue is drained without
            ' sleeping, one ID per pass.
            If MaintenanceQueue.Count <> 0 Then
                ' Any exception in a pass is swallowed so the loop keeps running.
                Try
                    SyncLock Users
                        Dim FirstID As Guid = MaintenanceQueue.Dequeue
                        ' IDs that RemoveUser has already removed fail this check and are simply
                        ' dropped from the queue.
                        If Users.ContainsKey(FirstID) Then
                            Dim InfoToRemove As UserInfoStructure = Users(FirstID)
                            If UserNameCount.ContainsKey(InfoToRemove.Name) Then
                                If UserNameCount(InfoToRemove.Name).Count > 1 Then
                                    UserNameCount(InfoToRemove.Name).Count -= 1
                                    UserNameCount(InfoToRemove.Name).CountPerIP_Minus(InfoToRemove.IP)
                                Else
                                    UserNameCount.Remove(InfoToRemove.Name)
                                End If
                            End If
                            Users.Remove(FirstID)
                        End If
                    End SyncLock
                Catch ex As Exception
                End Try
            Else
                Thread.Sleep(500)
            End If
        Loop
    End Sub

    Public Sub AddUser(ByVal ID As Guid, ByVal UserName As String, ByVal IP As IPAddress)
        Dim NewInfoStructure As New UserInfoStructure With {
            .IP = IP,
            .Name = UserName
        }
        SyncLock Users
            ' Dictionary.Add throws on a duplicate ID before any count is touched.
            Users.Add(ID, NewInfoStructure)
            ' A new CountClass already starts at Count 1, so only an existing entry is
            ' incremented.
            If UserNameCount.ContainsKey(UserName) Then UserNameCount(UserName).Count += 1 Else UserNameCount.Add(UserName, New CountClass)
            UserNameCount(UserName).CountPerIP_Plus(IP)
        End SyncLock
    End Sub

    Public Sub RemoveUser(ByVal ID As Guid)
        SyncLock Users
            MaintenanceQueue.Enqueue(ID)
            If Users.ContainsKey(ID) Then
                Dim InfoToRemove As UserInfoStructure = Users(ID)
                If UserNameCount.ContainsKey(InfoToRemove.Name) Then
                    ' For example, a name with two sessions from address X and one from Y has
                    ' Count 3, X at 2 and Y at 1. Removing the Y session gives Count 2 and drops
                    ' Y. Removing one X session gives Count 1 with X at 1. Removing the last
                    ' session finds Count at 1 and drops the whole entry, per-address counts
                    ' included.
                    If UserNameCount(InfoToRemove.Name).Count > 1 Then
                        UserNameCount(InfoToRemove.Name).Count -= 1
                        UserNameCount(InfoToRemove.Name).CountPerIP_Minus(InfoToRemove.IP)
                    Else
                        UserNameCount.Remove(InfoToRemove.Name)
                    End If
                End If
                Users.Remove(ID)
            End If
        End SyncLock
    End Sub

    Public Function GetCount(ByVal UserName As String) As Integer
        SyncLock Users
            If UserNameCount.ContainsKey(UserName) Then
                Return UserNameCount(UserName).Count
            Else
                Return 0
            End If
        End SyncLock
    End Function

    Public Function GetCountPerIP(ByVal UserName As String, ByVal IP As IPAddress) As Integer
        SyncLock Users
            If UserNameCount.ContainsKey(UserName) Then
                Return UserNameCount(UserName).CountPerIP_Get(IP)
            Else
                Return 0
            End If
        End SyncLock
    End Function

    Public Function GetInfo(ByVal ID As Guid) As UserInfoStructure
        SyncLock Users
            ' For a missing ID this returns a default structure whose IP and Name are both
            ' Nothing.
            If Users.ContainsKey(ID) Then Return Users(ID) Else Return Nothing
        End SyncLock
    End Function

    Public Structure UserInfoStructure
        Public IP As IPAddress
        Public Name As String
    End Structure

    Public Class CountClass
        Public Count As Integer = 1
        ''' <summary>
        ''' IPAddress compares by value, so equal addresses from different instances share one
        ''' counter.
        ''' </summary>
        Private CountPerIP As New Dictionary(Of IPAddress, IpCounter)

        Public Function CountPerIP_Get(ByVal IP As IPAddress) As Integer
            If CountPerIP.ContainsKey(IP) Then Return CountPerIP(IP).Hits Else Return 0
        End Function

        Public Sub CountPerIP_Plus(ByVal IP As IPAddress)
            If CountPerIP.ContainsKey(IP) Then CountPerIP(IP).Hits += 1 Else CountPerIP.Add(IP, New IpCounter)
        End Sub

        Public Sub CountPerIP_Minus(ByVal IP As IPAddress)
            If CountPerIP.ContainsKey(IP) Then
                ' Dropping the key at one hit lets CountPerIP_Get report 0 through its missing-key
                ' path. An address that is not present is ignored.
                If CountPerIP(IP).Hits <= 1 Then
                    CountPerIP.Remove(IP)
                Else
                    CountPerIP(IP).Hits -= 1
                End If
            End If
        End Sub

        Private Class IpCounter
            ''' <summary>
            ''' This starts at 1 because a counter is only created for the first session from an
            ''' address.
            ''' </summary>
            Public Hits As Integer = 1
        End Class
    End Class

End Class
