Imports System.Net.Sockets
Imports ManagementInterface
Imports System.Text

Friend Module IpEndPointHelper
    Public Function ParseEndPoint(HostPort As String, ByVal ControlEndPoint As System.Net.IPEndPoint) As System.Net.IPEndPoint
        Dim isLocal As Boolean
        Dim IPPort As Int32
        ' HostPort is expected as six comma-separated decimal numbers, four address bytes and then
        ' the high and low port bytes. Fewer than six parts throws an index error.
        Dim Parts As String() = HostPort.Split(","c)
        ' Addresses starting 192.168, 127 or 10, and the all-zero address, are treated as local.
        ' These prefixes are compared as text, so "010" does not match "10".
        If Parts(0) = "192" AndAlso Parts(1) = "168" Then
            isLocal = True
        ElseIf Parts(0) = "127" Then
            isLocal = True
        ElseIf Parts(0) = "10" Then
            isLocal = True
        ElseIf CDbl(Parts(0)) = 0 AndAlso CDbl(Parts(1)) = 0 AndAlso CDbl(Parts(2)) = 0 AndAlso CDbl(Parts(3)) = 0 Then
            isLocal = True
        End If
        ' The port is high byte times 256 plus low byte, so "4,1" gives 1025. Val returns 0 for
        ' text it cannot read.
        IPPort = CInt(((Val(Parts(4)) * &H100) + Val(Parts(5))))
        If isLocal Then
            ' For a local address, the given port is kept but the host is replaced with the
            ' control endpoint's address.
            Return New Net.IPEndPoint(ControlEndPoint.Address, IPPort)
        End If
        ' IPAddress.Parse throws if any part is outside 0 to 255.
        Return New Net.IPEndPoint(Net.IPAddress.Parse(Parts(0) & "." & Parts(1) & "." & Parts(2) & "." & Parts(3)), IPPort)
    End Function
    Public Function FormatEndPoint(DataEndPoint As System.Net.IPEndPoint, ServiceIP As String, ByVal LocalEndPoint As System.Net.IPEndPoint) As String
        Dim AddressParts() As String
        ' An empty ServiceIP means the address the control connection arrived on is advertised.
        If ServiceIP = "" Then
            ' MapToIPv4 turns an IPv4-mapped IPv6 address into a dotted quad, so the split below
            ' yields four parts.
            AddressParts = LocalEndPoint.Address.MapToIPv4.ToString.Split("."c)
        Else
            AddressParts = ResolveAddress(ServiceIP).MapToIPv4.ToString.Split("."c)
        End If
        Dim portNumber As Integer = DataEndPoint.Port
        Dim PortByte As Integer
        Dim IPPort As New Text.StringBuilder
        IPPort.Append(AddressParts(0))
        IPPort.Append(",")
        IPPort.Append(AddressParts(1))
        IPPort.Append(",")
        IPPort.Append(AddressParts(2))
        IPPort.Append(",")
        IPPort.Append(AddressParts(3))
        IPPort.Append(",")
        ' This is the reverse of ParseEndPoint, so port 1025 is written as "4,1".
        PortByte = portNumber \ 256
        IPPort.Append(PortByte.ToString)
        IPPort.Append(",")
        PortByte = portNumber Mod 256
        IPPort.Append(PortByte.ToString)
        AddressParts = Nothing
        Return IPPort.ToString
    End Function
    ''' <summary>
    ''' checks if string is ip address
    ''' if true it returns the ip address object, 
    ''' if false it resolves hostname and returns its first IPv4 address
    ''' </summary>
    Friend Function ResolveAddress(ByVal IP As String) As System.Net.IPAddress
        Dim address As Net.IPAddress
        If Net.IPAddress.TryParse(IP, address) Then
            Return address
        Else
            ' If the host has no IPv4 address, Array.Find returns Nothing.
            Return Array.Find(Net.Dns.GetHostAddresses(IP), Function(Found) Found.AddressFamily = AddressFamily.InterNetwork)
        End If
    End Function
End Module
