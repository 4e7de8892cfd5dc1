Imports MainService

''' <summary>
''' The path and endpoint rules that confinement and data-link redirection rest on, and a licence
''' key that breaks the decoder.
''' </summary>
Public Class RulesTests
    <Fact>
    Public Sub PathsResolveUnderTheHomePathOrGiveStar()
        Assert.Equal("/a/c", PathUtils.NormalizePath("/a/b/../c/"))
        Assert.Equal("*", PathUtils.NormalizePath("a/../.."))
        Assert.Equal("plain.txt", PathUtils.ResolveUserPath(" plain.txt ", "/home", "/home/sub"))
        Assert.Equal("/home/sub/x", PathUtils.ResolveUserPath("x/", "/home", "/home/sub"))
        Assert.Equal("/home/x", PathUtils.ResolveUserPath("/x", "/home", "/home/sub"))
        Assert.Equal("-la /home/x", PathUtils.ResolveUserPath("-la /x", "/home", "/home/sub"))
        Assert.Equal("/home", PathUtils.ResolveUserPath("/", "/home", "/home/sub"))
        Assert.Equal("*", PathUtils.ResolveUserPath("../..", "/home", "/home/sub"))
        Assert.Equal("*", PathUtils.ResolveUserPath("/../other", "/home", "/home"))
        ' A sibling whose name begins with the home folder's name is outside it.
        Assert.Equal("*", PathUtils.ResolveUserPath("../home2/x", "/home", "/home"))
        Assert.Equal("/x", PathUtils.ResolveUserPath("/x", "/", "/"))
        Assert.Equal("/sub", PathUtils.GetPathSuffix("/home/sub", 5))
        Assert.Equal("/", PathUtils.GetPathSuffix("/home", 5))
        Assert.Equal("*", PathUtils.GetPathSuffix("/", 5))
    End Sub

    <Fact>
    Public Sub DataEndpointsAreParsedAndFormatted()
        Dim Control As New IPEndPoint(IPAddress.Parse("198.51.100.9"), 21)
        ' Private, loopback and zero addresses are replaced by the control connection's address.
        For Each Given As String In {"192,168,1,2,4,1", "10,0,0,1,4,1", "127,0,0,1,4,1", "0,0,0,0,4,1"}
            Assert.Equal(New IPEndPoint(Control.Address, 1025), IpEndPointHelper.ParseEndPoint(Given, Control))
        Next
        Assert.Equal(New IPEndPoint(IPAddress.Parse("203.0.113.5"), 21), IpEndPointHelper.ParseEndPoint("203,0,113,5,0,21", Control))
        Dim Listener As New IPEndPoint(IPAddress.Any, 1025)
        Assert.Equal("198,51,100,9,4,1", IpEndPointHelper.FormatEndPoint(Listener, "", Control))
        Assert.Equal("192,0,2,7,4,1", IpEndPointHelper.FormatEndPoint(Listener, "192.0.2.7", Control))
        Assert.Equal("198,51,100,9,4,1", IpEndPointHelper.FormatEndPoint(Listener, "", New IPEndPoint(IPAddress.Parse("::ffff:198.51.100.9"), 21)))
    End Sub

    <Fact>
    Public Sub KeyThatBreaksTheDecoderLeavesTheCopyUnregistered()
        ' Each group of four repeats one letter: A to Z, then four more, give one block too few.
        Dim Key As New Text.StringBuilder
        For Each Letter As Char In "ABCDEFGHIJKLMNOPQRSTUVWXYZABCD"
            Key.Append(Letter, 4)
        Next
        SettingExchange.Reg = Key.ToString
        ServerOptions.Load()
        Assert.False(ServerOptions.Registered)
        Broadcaster.SendWelcome("Hello.")
        Assert.Equal("220-This copy is not registered." & vbCrLf & "220 Hello." & vbCrLf, Text.Encoding.ASCII.GetString(Broadcaster.Welcome))
    End Sub
End Class
