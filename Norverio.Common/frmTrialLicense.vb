' Trial dialog that cannot be closed until a countdown of mMaxTime seconds ends. Init fills the
' labels, disables Close and starts a one-second System.Timers.Timer. Each Elapsed tick runs off
' the UI thread: it stops the timer, counts one second, passes the label update to the UI thread
' through Invoke and restarts the timer. When the count reaches zero, it enables Close in the same
' way. In local mode the register link lets the user choose a license file, which is then
' available through LicenseFileName.
Imports System.Timers

Public Class frmTrialLicense

    Private WithEvents mTimer As System.Timers.Timer
    Private mSeconds As Integer = 0
    ''' <summary>
    ''' Countdown length in seconds; the label shows mMaxTime minus mSeconds.
    ''' </summary>
    Private mMaxTime As Integer = 20
    Private mInfoTitle As String
    Private mLicenseFile As String


    Public Sub Init(ByVal Days As Integer, ByVal ProductName As String, ByVal Icon As System.Drawing.Icon, ByVal LocalMode As Boolean, ByVal InfoTitle As String)
        mInfoTitle = InfoTitle
        Text = ProductName & " - Trial"
        Me.Icon = Icon
        lblHeader.Text = ProductName
        lblDays.Text = CStr(Days)
        lblTimer.Text = CStr(mMaxTime)
        lblRegister.Visible = LocalMode
        btnClose.Enabled = False
        mTimer = New System.Timers.Timer(1000)
        mTimer.Start()
    End Sub

    Public ReadOnly Property LicenseFileName As String
        Get
            Return mLicenseFile
        End Get
    End Property

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub SetLabel()
        If InvokeRequired Then
            Invoke(New delSetLabel(AddressOf SetLabel))
        Else
            lblTimer.Text = CStr(mMaxTime - mSeconds)
        End If
    End Sub

    Private Sub EnableButton()
        If InvokeRequired Then
            Invoke(New delEnableButton(AddressOf EnableButton))
        Else
            btnClose.Enabled = True
        End If
    End Sub

    Private Sub mTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles mTimer.Elapsed
        ' Stopping first keeps ticks from overlapping while Invoke waits on the UI thread.
        mTimer.Stop()
        ' With 20 seconds, the 20th tick shows 0 and restarts the timer; the 21st enables Close
        ' and leaves the timer stopped.
        If mMaxTime - mSeconds > 0 Then
            mSeconds += 1
            SetLabel()
            mTimer.Start()
        Else
            EnableButton()
        End If
    End Sub

    Private Delegate Sub delSetLabel()
    Private Delegate Sub delEnableButton()


    Private Sub frmTrialLicense_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Cancels every close, the title-bar button included, until the countdown has enabled
        ' Close.
        e.Cancel = Not btnClose.Enabled
    End Sub

    Private Sub lblRegister_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblRegister.LinkClicked
        Dim aOpen As New OpenFileDialog
        aOpen.Filter = My.Resources.LicenseFileFilter
        aOpen.CheckFileExists = True
        If aOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Only the path is kept; the caller reads it through LicenseFileName.
            mLicenseFile = aOpen.FileName
            MessageBox.Show(My.Resources.Msg_Restart, mInfoTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
End Class
