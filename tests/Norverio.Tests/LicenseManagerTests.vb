Imports System.Net
Imports System.Net.Sockets
Imports Norverio.Common
Imports Res = Norverio.Common.My.Resources.Resources

Public Class LicenseManagerTests

    Private Shared Function NewSettings(ByVal Port As Integer) As Settings
        Return New Settings With {.ServerName = "localhost", .Port = Port, .ProductCode = "TALRATRA", .LicKey = New Byte(23) {},
            .RemoteTimeOut = 5, .LicenseFile = Path.GetTempFileName(), .TrialFile = Path.GetTempFileName(), .LocalMD5 = "00000000000000000000000000000000"}
    End Function

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Private Shared Function Check(ByVal Settings As Settings) As CheckResult
        Dim manager As New LicenseManager(Settings)
        manager.Init()
        Check = manager.CheckLicenseSilent()
        manager.ReturnLicence()
        manager.Close()
    End Function

    <Fact>
    Public Sub NetworkModeWithTheStandInRunningIsConnectedAndRefused()
        Dim port = FreePort()
        Dim server = Process.Start(New ProcessStartInfo("mono", "NorverioLicenseServer.exe " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            Assert.StartsWith("Licence server stand-in listening", server.StandardOutput.ReadLine())
            Dim result = Check(NewSettings(port))
            Assert.True(result.Error)
            Assert.Equal(EnumLicenseState.NotLicensed, result.LicenseState)
            Dim expected = Res.MsgErrorInvalidLicence2.Replace("{SERVERANDPORTNAME}", "localhost:" & port).Split("{"c)(0)
            Assert.StartsWith(expected, result.ErrorMessage)
        Finally
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub NetworkModeWithNothingOnThePortIsNotConnected()
        Dim port = FreePort()
        Dim result = Check(NewSettings(port))
        Assert.True(result.Error)
        Assert.Equal(Res.MsgErrorLicenseServer.Replace("{SERVERANDPORTNAME}", "localhost:" & port), result.ErrorMessage)
    End Sub

    <Fact>
    Public Sub LocalModeRefusesANorverioLocalWithAnotherHash()
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(GetType(LicenseManager).Assembly.Location), "Norverio.Local.dll")))
        Dim settings = NewSettings(0)
        settings.LocalMode = True
        Dim result = Check(settings)
        Assert.True(result.Error)
        Assert.Equal(Res.MsgErrorLocalLicenseServer, result.ErrorMessage)
    End Sub

    <Fact>
    Public Sub LocalLicenseServerAnswersWithAnErrorText()
        Dim server As New Norverio.Local.LicenseServer(Path.GetTempFileName(), Path.GetTempFileName())
        Assert.StartsWith("ERROR [4]", server.GetLicense("00112233"))
        Assert.StartsWith("ERROR", server.GetTrialLicense("00112233"))
        Assert.Equal("", server.StatusInquiry())
    End Sub
End Class
