Imports System.Net.Sockets
Imports ManagementInterface
Imports System.Text

Friend Module IpEndPointHelper
    Public Function ParseEndPoint(zString As String, ByVal axIPEP As System.Net.IPEndPoint) As System.Net.IPEndPoint
        Dim isLocal As Boolean
        Dim IPPort As Int32
        Dim wtf As String() = zString.Split(","c)
        If wtf(0) = "192" AndAlso wtf(1) = "168" Then
            isLocal = True
        ElseIf wtf(0) = "127" Then
            isLocal = True
        ElseIf wtf(0) = "10" Then
            isLocal = True
        ElseIf CDbl(wtf(0)) = 0 AndAlso CDbl(wtf(1)) = 0 AndAlso CDbl(wtf(2)) = 0 AndAlso CDbl(wtf(3)) = 0 Then
            isLocal = True
        End If
        IPPort = CInt(((Val(wtf(4)) * &H100) + Val(wtf(5))))
        If isLocal Then
            Return New Net.IPEndPoint(axIPEP.Address, IPPort)
        End If
        Return New Net.IPEndPoint(Net.IPAddress.Parse(wtf(0) & "." & wtf(1) & "." & wtf(2) & "." & wtf(3)), IPPort)
    End Function
    Public Function FormatEndPoint(Ip As System.Net.IPEndPoint, thestring As String, ByVal ePIP As System.Net.IPEndPoint) As String
        Dim tempstring() As String
        If thestring = "" Then
            tempstring = ePIP.Address.MapToIPv4.ToString.Split("."c)
        Else
            tempstring = ResolveAddress(thestring).MapToIPv4.ToString.Split("."c)
        End If
        Dim portNumber As Integer = Ip.Port
        Dim portnumberSTorD As Integer
        Dim IPPort As New Text.StringBuilder
        IPPort.Append(tempstring(0))
        IPPort.Append(",")
        IPPort.Append(tempstring(1))
        IPPort.Append(",")
        IPPort.Append(tempstring(2))
        IPPort.Append(",")
        IPPort.Append(tempstring(3))
        IPPort.Append(",")
        portnumberSTorD = portNumber \ 256
        IPPort.Append(portnumberSTorD.ToString)
        IPPort.Append(",")
        portnumberSTorD = portNumber Mod 256
        IPPort.Append(portnumberSTorD.ToString)
        tempstring = Nothing
        Return IPPort.ToString
    End Function
    ''' <summary>
    ''' checks if string is ip address
    ''' if true it returns the ip address object, 
    ''' if false it resolves hostname and returns its first IPv4 address
    ''' </summary>
    Friend Function ResolveAddress(ByVal IP As String) As System.Net.IPAddress
        Dim address As Net.IPAddress
        Dim result As Boolean = Net.IPAddress.TryParse(IP, address)
        If result = True Then
            Return address
        Else
            Return Array.Find(Net.Dns.GetHostAddresses(IP), Function(Found) Found.AddressFamily = AddressFamily.InterNetwork)
        End If
    End Function
End Module
