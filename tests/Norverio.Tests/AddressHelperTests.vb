Imports Norverio.LicenseService.Interfaces

Public Class AddressHelperTests

    <Fact>
    Public Sub GetMACGivesTheAdaptersOfThisMachineNotTheLoopback()
        ' What `ip link` shows: every adapter that is up, other than lo, written like 02-FC-00-00-00-01.
        Dim expected = Directory.GetDirectories("/sys/class/net").
            Where(Function(d) Path.GetFileName(d) <> "lo" AndAlso File.ReadAllText(Path.Combine(d, "operstate")).Trim() = "up").
            Select(Function(d) File.ReadAllText(Path.Combine(d, "address")).Trim().ToUpperInvariant().Replace(":", "-")).ToList()
        Dim macs = AddressHelper.GetMAC(Environment.MachineName)
        Assert.NotEmpty(expected)
        Assert.Equal(expected.OrderBy(Function(m) m), macs.OrderBy(Function(m) m))
    End Sub
End Class
