Imports System.Windows.Forms
Imports Norverio.Common

Public Class LicenseDialogTests

    <Fact>
    Public Sub ConnectionErrorClampsTheTimeOutAndReturnsItsValues()
        Using dialog As New frmConnectionError()
            ' Time-outs of 0 and 5000 are expected to read back as 1 and 1000, so Init keeps
            ' TimeOut within 1 to 1000 while passing the server name and port through unchanged.
            dialog.Init(Nothing, "Title", "Message", "server", 27001, 0)
            Assert.Equal(("server", 27001, 1), (dialog.ServerName, dialog.Port, dialog.TimeOut))
            Assert.Equal("Message", dialog.lblErrorMessage.Text)
            dialog.Init(Nothing, "Title", "Message", "", 80, 5000)
            Assert.Equal(1000, dialog.TimeOut)
            ' Retry stays disabled while the server name is empty and turns on as soon as text is
            ' typed.
            Assert.False(dialog.btnRetry.Enabled)
            dialog.txtServerName.Text = "other"
            Assert.True(dialog.btnRetry.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TrialLicenseShowsTheDaysAndKeepsCloseDisabledUntilTheCountdownEnds()
        Using dialog As New frmTrialLicense()
            dialog.Init(12, "Product", Nothing, True, "Info")
            dialog.Show()
            Assert.Equal("12", dialog.lblDays.Text)
            Assert.True(dialog.lblRegister.Visible)
            ' Closing during the countdown is expected to leave the form open.
            dialog.Close()
            Assert.True(dialog.Visible)
            Dim watch = Stopwatch.StartNew()
            ' DoEvents lets the form run its countdown on this thread, and the 30-second cap keeps
            ' a stuck countdown from hanging the test.
            While Not dialog.btnClose.Enabled AndAlso watch.Elapsed.TotalSeconds < 30
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
            Assert.InRange(watch.Elapsed.TotalSeconds, 19, 30)
            Assert.Equal("0", dialog.lblTimer.Text)
            dialog.Close()
            Assert.False(dialog.Visible)
        End Using
    End Sub
End Class
