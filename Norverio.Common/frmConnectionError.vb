''' <summary>
''' Dialog shown after a connection failure that lets the user edit the server name, port and
''' timeout and then retry. The caller calls Init first, which fills the fields, limits the timeout
''' to the spinner's range, for example a value above Maximum becomes Maximum, and enables Retry
''' only while a server name is entered. Later text changes check this again. The port is not
''' limited and must fit the spinner, whose Maximum is 65535. Retry closes with OK and Cancel closes
''' with Cancel, after which the caller reads ServerName, Port and TimeOut.
''' </summary>
Public Class frmConnectionError

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        numPort.Maximum = 65535
    End Sub

    Public Sub Init(ByVal ApplicationIcon As System.Drawing.Icon, ByVal Title As String, ByVal Message As String, ByVal ServerName As String, ByVal Port As Integer, TimeOut As Integer)
        Me.Icon = ApplicationIcon
        Text = Title
        txtServerName.Text = ServerName
        numPort.Value = Port
        numTimeOut.Value = Math.Min(Math.Max(numTimeOut.Minimum, TimeOut), numTimeOut.Maximum)
        lblErrorMessage.Text = Message
        UpdateButtonStatus()
    End Sub

    Public ReadOnly Property ServerName As String
        Get
            Return txtServerName.Text
        End Get
    End Property

    Public ReadOnly Property Port As Integer
        Get
            Return CInt(numPort.Value)
        End Get
    End Property

    Public ReadOnly Property TimeOut As Integer
        Get
            Return CInt(numTimeOut.Value)
        End Get
    End Property

    Private Sub UpdateButtonStatus()
        btnRetry.Enabled = txtServerName.Text.Length > 0
    End Sub

    Private Sub txtServerName_TextChanged(sender As Object, e As EventArgs) Handles txtServerName.TextChanged
        UpdateButtonStatus()
    End Sub

    Private Sub btnRetry_Click(sender As Object, e As EventArgs) Handles btnRetry.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
End Class
