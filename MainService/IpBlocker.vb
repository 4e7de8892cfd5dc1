Imports System
Imports System.Collections.Generic
Imports System.Net
Imports ManagementInterface.StructureModule

''' <summary>
''' Each attempt queue holds expiry times rather than attempt times, so the queue length is the
''' number of attempts still inside the window. An address is in a BlockedUntil list only until
''' its time has passed and a later pass removes it.
''' </summary>
Module IpBlocker
    ''' <summary>
    ''' Store List of IP and refuse attempt if resolve limit
    ''' </summary>
    Public PasswordBlockedUntil As Dictionary(Of IPAddress, Date)
    Public LinkBlockedUntil As Dictionary(Of IPAddress, Date)
    Public PasswordAttempts As Dictionary(Of IPAddress, Queue(Of Date))
    Public LinkAttempts As Dictionary(Of IPAddress, Queue(Of Date))
    ''' <summary>
    ''' This is the next time RemoveExpired may do a pass. Passes run at most once every 60
    ''' seconds unless forced.
    ''' </summary>
    Private NextPass As Date = Now

    ''' <summary>
    ''' Increase try password count
    ''' </summary>
    ''' <param name="IP"></param>
    Public Sub RecordPasswordTry(IP As IPAddress)
        Try
            '--- Check if enabled
            If SettingExchange.Block_TryPassword_MaxTries <= 0 Then Return
            If SettingExchange.Block_TryPassword_MinTime <= 0 Then Return
            ' A blocked address is not counted. This is also why the Add below cannot hit an
            ' existing key.
            If PasswordBlockedUntil.ContainsKey(IP) Then Return

            '--- If IP is not in the queue then add
            If Not PasswordAttempts.ContainsKey(IP) Then PasswordAttempts.Add(IP, New Queue(Of Date))
            '--- Insert to Queue
            PasswordAttempts(IP).Enqueue(Now.AddSeconds(SettingExchange.Block_TryPassword_MinTime))
            ' The check below runs after pruning, but pruning runs at most once a minute.
            RemoveExpired()

            '--- Check if reach limit then add to block list
            If PasswordAttempts(IP).Count > SettingExchange.Block_TryPassword_MaxTries Then
                ' The limit is exceeded only on attempt MaxTries + 1. With MaxTries 5 and
                ' MinTime 60, the sixth try within about a minute blocks the address for
                ' BlockTime seconds.
                PasswordBlockedUntil.Add(IP, Now.AddSeconds(SettingExchange.Block_TryPassword_BlockTime))
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Increase try link count
    ''' </summary>
    ''' <param name="IP"></param>
    Public Sub RecordLinkTry(IP As IPAddress)
        Try
            '--- Check if enabled
            If SettingExchange.Block_TryLink_MaxTries <= 0 Then Return
            If SettingExchange.Block_TryLink_MinTime <= 0 Then Return
            ' This mirrors RecordPasswordTry, using the link settings and lists.
            If LinkBlockedUntil.ContainsKey(IP) Then Return

            '--- If IP is not in the queue then add
            If Not LinkAttempts.ContainsKey(IP) Then LinkAttempts.Add(IP, New Queue(Of Date))
            '--- Insert to Queue
            LinkAttempts(IP).Enqueue(Now.AddSeconds(SettingExchange.Block_TryLink_MinTime))
            RemoveExpired()

            '--- Check if reach limit then add to block list
            If LinkAttempts(IP).Count > SettingExchange.Block_TryLink_MaxTries Then
                LinkBlockedUntil.Add(IP, Now.AddSeconds(SettingExchange.Block_TryLink_BlockTime))
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Check if this IP is now banned
    ''' </summary>
    ''' <param name="IP"></param>
    ''' <returns></returns>
    Public Function IsBlocked(IP As IPAddress) As Boolean
        RemoveExpired()
        If PasswordBlockedUntil.ContainsKey(IP) OrElse LinkBlockedUntil.ContainsKey(IP) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' With ForceClear, the pass runs at once and the 60 second timer restarts from now. Empty
    ''' queues are then kept rather than removed.
    ''' </summary>
    Private Sub RemoveExpired(Optional ForceClear As Boolean = False)
        Try
            '--- Wait for next 60 sec
            If Now > NextPass OrElse ForceClear Then
                If ForceClear = True OrElse NextPass = Date.MaxValue Then
                    NextPass = Now
                End If
                NextPass = NextPass.AddSeconds(60)
            Else
                Return
            End If

            '--- Declare Shared Var
            Dim IPTmp As IPAddress

            '--- Processing Counter Link Try
            If LinkAttempts.Count > 0 Then
                ' Empty queues are removed after the loop, because removing from a dictionary
                ' while enumerating its Keys throws.
                Dim Trash As New Queue(Of IPAddress)
                '--- Processing Queue require unblock
                For Each IPItem In LinkAttempts.Keys
                    If LinkAttempts(IPItem).Count = 0 Then
                        Trash.Enqueue(IPItem)
                        Continue For
                    End If
                    While LinkAttempts(IPItem).Peek <= Now
                        LinkAttempts(IPItem).Dequeue()
                        ' Peek on an empty queue throws, so the loop stops once the last entry
                        ' is gone.
                        If LinkAttempts(IPItem).Count = 0 Then Exit While
                    End While
                Next
                While Not ForceClear AndAlso Trash.Count <> 0
                    IPTmp = Trash.Dequeue
                    If LinkAttempts(IPTmp).Count <> 0 Then Continue While
                    LinkAttempts.Remove(IPTmp)
                End While
            End If

            '--- Processing Counter Password Try
            If PasswordAttempts.Count > 0 Then
                Dim Trash As New Queue(Of IPAddress)
                '--- Processing Queue require unblock
                For Each IPItem In PasswordAttempts.Keys
                    If PasswordAttempts(IPItem).Count = 0 Then
                        Trash.Enqueue(IPItem)
                        Continue For
                    End If
                    While PasswordAttempts(IPItem).Peek <= Now
                        PasswordAttempts(IPItem).Dequeue()
                        If PasswordAttempts(IPItem).Count = 0 Then Exit While
                    End While
                Next
                While Not ForceClear AndAlso Trash.Count <> 0
                    IPTmp = Trash.Dequeue
                    If PasswordAttempts(IPTmp).Count <> 0 Then Continue While
                    PasswordAttempts.Remove(IPTmp)
                End While
            End If


            '--- Processing Block List
            If LinkBlockedUntil.Count > 0 Then
                ' ToList copies the keys, so entries can be removed inside this loop.
                For Each IPItem In LinkBlockedUntil.Keys.ToList()
                    ' Dropping the attempt history of a blocked address means that, once
                    ' unblocked, it starts counting from zero.
                    If LinkAttempts.ContainsKey(IPItem) Then
                        LinkAttempts.Remove(IPItem)
                    End If
                    If LinkBlockedUntil(IPItem) < Now Then LinkBlockedUntil.Remove(IPItem)
                Next
            End If

            '--- Processing Block List
            If PasswordBlockedUntil.Count > 0 Then
                For Each IPItem In PasswordBlockedUntil.Keys.ToList()
                    If PasswordAttempts.ContainsKey(IPItem) Then
                        PasswordAttempts.Remove(IPItem)
                    End If
                    If PasswordBlockedUntil(IPItem) < Now Then PasswordBlockedUntil.Remove(IPItem)
                Next
            End If


        Catch ex As Exception

        End Try
    End Sub

    Public Function GetTempBlocks() As ListOfTempBlock
        ' Forcing a pass makes the returned list reflect expiries as of now, not as of the
        ' last timed pass.
        RemoveExpired(True)
        '---
        Dim Rs As New ListOfTempBlock
        If PasswordBlockedUntil.Count <> 0 Then
            For Each BlockItem In PasswordBlockedUntil.Keys
                Try
                    Dim ItemAddResult As New TempBlockItemStructure
                    ItemAddResult.IP = BlockItem
                    ItemAddResult.UnblockTime = PasswordBlockedUntil(BlockItem)
                    Rs.Add(ItemAddResult)
                Catch ex As Exception
                End Try
            Next
        End If
        ' An address blocked for both passwords and links appears twice, once with each
        ' unblock time.
        If LinkBlockedUntil.Count <> 0 Then
            For Each BlockItem In LinkBlockedUntil.Keys
                Try
                    Dim ItemAddResult As New TempBlockItemStructure
                    ItemAddResult.IP = BlockItem
                    ItemAddResult.UnblockTime = LinkBlockedUntil(BlockItem)
                    Rs.Add(ItemAddResult)
                Catch ex As Exception
                End Try
            Next
        End If
        Return Rs
    End Function
    ''' <summary>
    ''' Add new case to unblock an IP. Note: this function for manual control. Restart will refresh this list
    ''' </summary>
    ''' <param name="IP"></param>
    Public Sub Unblock(IP As IPAddress)
        ' The forced pass first clears attempt history for blocked addresses, so an unblocked
        ' address starts with no counted tries.
        RemoveExpired(True)
        If PasswordBlockedUntil.ContainsKey(IP) Then
            PasswordBlockedUntil.Remove(IP)
        End If
        If LinkBlockedUntil.ContainsKey(IP) Then
            LinkBlockedUntil.Remove(IP)
        End If
    End Sub
End Module
