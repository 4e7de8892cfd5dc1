Imports MainService

''' <summary>
''' Temporary blocks after too many tries, and the permanent block list, as a client meets them.
''' </summary>
Public Class BlockingTests
    ''' <summary>
    ''' A connection counts as refused when the client gets no welcome reply; Using disposes the
    ''' client in both cases.
    ''' </summary>
    Private Shared Function IsRefused(ByVal Service As ProxyService) As Boolean
        Using Client As FtpClient = Service.Connect()
            Return Client.Welcome Is Nothing
        End Using
    End Function

    <Fact>
    Public Sub WrongPasswordsPastMaxTriesBlockTheAddressUntilRemoved()
        Using Service As New ProxyService
            ' With these settings the test expects two wrong passwords to be answered with 530 and
            ' the connection after them to be refused; the unblock time is checked against 500
            ' seconds, leaving room under the 600 given here.
            Module_Interface.Block_Setting_Set(0, 60, 600, 1, 120, 600)
            Service.AddUser("alice", "pw")
            For Try_ As Integer = 1 To 2
                Assert.False(IsRefused(Service))
                Assert.StartsWith("530", Service.WrongPassword("alice"))
            Next
            Assert.True(IsRefused(Service))
            Dim Blocked As ManagementInterface.StructureModule.ListOfTempBlock = Module_Interface.Block_Get_Temp()
            Assert.Contains(Blocked, Function(Item) Item.IP.Equals(IPAddress.Loopback) AndAlso Item.UnblockTime > Now.AddSeconds(500))
            ' Removing the temporary block must empty the temporary list and let the next
            ' connection get its welcome again.
            Module_Interface.Block_Remove_Temp(IPAddress.Loopback)
            Assert.Empty(Module_Interface.Block_Get_Temp())
            Assert.False(IsRefused(Service))
        End Using
    End Sub

    <Fact>
    Public Sub TriesAreNotCountedWhileBlockingIsOff()
        ' Block_Setting_Set is not called here, and the test asserts that three wrong passwords
        ' neither refuse the next connection nor add a temporary block.
        Using Service As New ProxyService
            Service.AddUser("alice", "pw")
            For Try_ As Integer = 1 To 3
                Assert.StartsWith("530", Service.WrongPassword("alice"))
            Next
            Assert.False(IsRefused(Service))
            Assert.Empty(Module_Interface.Block_Get_Temp())
        End Using
    End Sub

    <Fact>
    Public Sub PermanentBlockTakesEffectWhileRunningAndIsLifted()
        Using Service As New ProxyService
            Assert.True(Module_Interface.Block_Insert(IPAddress.Loopback))
            ' The second insert returns False because the address is already listed.
            Assert.False(Module_Interface.Block_Insert(IPAddress.Loopback))
            Assert.Contains(IPAddress.Loopback, Module_Interface.Block_Read())
            ' The block must apply to the running service without a restart, and lifting it with
            ' Block_Delete must let the next connection in.
            Assert.True(IsRefused(Service))
            Assert.True(Module_Interface.Block_Delete(IPAddress.Loopback))
            Assert.Empty(Module_Interface.Block_Read())
            Assert.False(IsRefused(Service))
        End Using
    End Sub
End Class
