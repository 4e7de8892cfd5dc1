Imports System
Imports System.Collections.Generic
Imports System.Timers

Friend Module AddressFilter

    ''' <summary>
    ''' Creates the shared collections that PermanentBlockList and IpBlocker work on. The empty
    ''' BlockedIps list is created before Reload is called, and every collection must exist before
    ''' IsRestricted runs or any attempt is recorded.
    ''' </summary>
    Public Sub Initialize()
        PermanentBlockList.BlockedIps = New Global.System.Collections.Generic.List(Of System.Net.IPAddress)()
        IpBlocker.PasswordBlockedUntil = New Global.System.Collections.Generic.Dictionary(Of System.Net.IPAddress, Date)()
        IpBlocker.LinkBlockedUntil = New System.Collections.Generic.Dictionary(Of System.Net.IPAddress, Date)()
        PermanentBlockList.Reload()
        IpBlocker.PasswordAttempts = New Global.System.Collections.Generic.Dictionary(Of Net.IPAddress, Generic.Queue(Of Date))()
        IpBlocker.LinkAttempts = New System.Collections.Generic.Dictionary(Of System.Net.IPAddress, System.Collections.Generic.Queue(Of System.DateTime))()
    End Sub

    ''' <summary>
    ''' Clears each collection and then sets it to Nothing, so these fields stay Nothing until
    ''' Initialize runs again.
    ''' </summary>
    Public Sub Shutdown()
        PermanentBlockList.BlockedIps.Clear()
        PermanentBlockList.BlockedIps = Nothing
        IpBlocker.PasswordBlockedUntil.Clear()
        IpBlocker.PasswordBlockedUntil = Nothing
        IpBlocker.LinkBlockedUntil.Clear()
        IpBlocker.LinkBlockedUntil = Nothing
        IpBlocker.PasswordAttempts.Clear()
        IpBlocker.PasswordAttempts = Nothing
        IpBlocker.LinkAttempts.Clear()
        IpBlocker.LinkAttempts = Nothing
    End Sub

    ''' <summary>
    ''' Returns False only when neither the permanent list nor the timed blocker holds the address.
    ''' A hit in either one alone is enough to refuse the connection.
    ''' </summary>
    Public Function IsRestricted(ByVal IP As Net.IPAddress) As Boolean
        If Not PermanentBlockList.IsBlocked(IP) AndAlso Not IpBlocker.IsBlocked(IP) = True Then
            Return False
        Else
            Return True
        End If
    End Function

End Module
