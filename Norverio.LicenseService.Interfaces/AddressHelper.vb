''' <summary>
''' Liefert die MAC-Adressen der Netzwerkkarten, die die Adressen des Rechners tragen
''' </summary>
Public Class AddressHelper

    ''' <summary>
    ''' Resolves HostName; a loopback answer means this machine, so every adapter that is up counts.
    ''' </summary>
    Public Shared Function GetMAC(ByVal HostName As String) As List(Of String)
        Dim hostIPs As IPAddress() = Dns.GetHostAddresses(HostName)
        Dim isLocal As Boolean = hostIPs.Any(Function(ip) IPAddress.IsLoopback(ip))
        Dim listMAC As New List(Of String)
        For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            Dim mac As Byte() = nic.GetPhysicalAddress().GetAddressBytes()
            If nic.NetworkInterfaceType = NetworkInterfaceType.Loopback OrElse mac.All(Function(b) b = 0) Then Continue For
            Dim nicIPs = nic.GetIPProperties().UnicastAddresses.Select(Function(u) u.Address)
            If (isLocal AndAlso nic.OperationalStatus = OperationalStatus.Up) OrElse nicIPs.Any(Function(ip) hostIPs.Contains(ip)) Then
                listMAC.Add(BitConverter.ToString(mac))
            End If
        Next
        Return listMAC
    End Function
End Class
