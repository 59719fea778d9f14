Imports System.Net
Imports System.Windows.Forms
Imports System.Net.Sockets
Imports Norverio.Common
Imports Res = Norverio.Common.My.Resources.Resources

Public Class LicenseManagerTests

    Private Shared Function NewSettings(ByVal Port As Integer) As Settings
        ' Each call creates fresh temporary licence and trial files, so no test sees another
        ' test's licence state.
        Return New Settings With {.ServerName = "localhost", .Port = Port, .ProductCode = "TALRATRA", .LicKey = New Byte(23) {},
            .RemoteTimeOut = 5, .LicenseFile = Path.GetTempFileName(), .TrialFile = Path.GetTempFileName(), .LocalMD5 = "00000000000000000000000000000000"}
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 asks the system for an unused port, and the listener is stopped at once so the
        ' number is free for the caller.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' Runs the whole cycle of Init, CheckLicenseSilent, ReturnLicence and Close, and returns only
    ''' the check's result, so every test leaves its manager closed.
    ''' </summary>
    Private Shared Function Check(ByVal Settings As Settings) As CheckResult
        Dim manager As New LicenseManager(Settings)
        manager.Init()
        Check = manager.CheckLicenseSilent()
        manager.ReturnLicence()
        manager.Close()
    End Function

    Private Shared Function StartServer(ByVal Port As Integer) As Process
        StartServer = Process.Start(New ProcessStartInfo("mono", "NorverioLicenseServer.exe " & Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.StartsWith("Licence server stand-in listening", StartServer.StandardOutput.ReadLine())
    End Function

    <Fact>
    Public Sub NetworkModeWithTheStandInRunningIsConnectedAndRefused()
        Dim port = FreePort()
        Dim server = StartServer(port)
        Try
            Dim result = Check(NewSettings(port))
            Assert.True(result.Error)
            Assert.Equal(EnumLicenseState.NotLicensed, result.LicenseState)
            ' After the server and port are filled in, only the text before the next brace is
            ' compared.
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
        ' With nothing listening, the check cannot connect, and the whole message is the server
        ' error text with localhost and the port filled in.
        Assert.Equal(Res.MsgErrorLicenseServer.Replace("{SERVERANDPORTNAME}", "localhost:" & port), result.ErrorMessage)
    End Sub

    <Fact>
    Public Sub ConnectionErrorRetryReconnectsWithTheNewValues()
        Dim port = FreePort()
        Dim server = StartServer(port)
        ' The settings name a second free port with no server, so the first connection fails and
        ' the connection error dialog appears.
        Dim settings = NewSettings(FreePort())
        Dim oldPort = settings.Port
        Dim shown As New List(Of String)
        ' Answers the windows CheckLicense shows: the connection error gets the stand-in's port and Retry,
        ' the refusal's message box OK.
        Dim timer As New Timer With {.Interval = 100}
        ' A WinForms timer ticks on the UI thread, so these ticks run inside the message loops of
        ' CheckLicense's modal windows while that call is blocked.
        AddHandler timer.Tick, Sub()
                                   For Each window In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList()
                                       Dim dialog = TryCast(window, frmConnectionError)
                                       If dialog IsNot Nothing Then
                                           shown.Add(dialog.lblErrorMessage.Text)
                                           dialog.numPort.Value = port
                                           dialog.btnRetry.PerformClick()
                                       ElseIf window.GetType().Name = "MessageBoxForm" Then
                                           shown.Add(window.Text)
                                           window.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
        Try
            Dim manager As New LicenseManager(settings)
            manager.Init()
            timer.Start()
            Assert.False(manager.CheckLicense())
            Assert.Equal(port, settings.Port)
            ' Exactly two windows are expected: the connection error first, then the refusal's
            ' message box.
            Assert.Equal(2, shown.Count)
            Assert.StartsWith("The license server's localhost:" & oldPort, shown(0))
            Assert.DoesNotContain("{\n}", shown(0))
            manager.Close()
        Finally
            timer.Dispose()
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub LocalModeRefusesANorverioLocalWithAnotherHash()
        ' The test requires Norverio.Local.dll to sit beside the LicenseManager assembly, so local
        ' mode finds the file.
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
        ' Given new empty temporary files, the local server answers with error text instead of a
        ' licence.
        Assert.StartsWith("ERROR [4]", server.GetLicense("00112233"))
        Assert.StartsWith("ERROR", server.GetTrialLicense("00112233"))
        Assert.Equal("", server.StatusInquiry())
    End Sub
End Class
