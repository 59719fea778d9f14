''' <summary>
''' Mutable settings passed to each new LicenseHandler. CheckLicense overwrites ServerName, Port and
''' RemoteTimeOut when the user retries from the connection dialog. LocalMode swaps server messages
''' for local ones, and RemoteTimeOut starts at 10.
''' </summary>
Public Class Settings
    Public Property ApplicationName As String
    Public Property ApplicationIcon As Icon
    Public Property MessageBoxErrorTitle As String
    Public Property MessageBoxInfoTitle As String
    Public Property LicKey() As Byte()
    Public Property TrialCode As String
    Public Property LicenseFile As String
    Public Property TrialFile As String
    Public Property LocalMD5 As String

    Public Property ServerName As String
    Public Property Port As Integer
    Public Property LocalMode As Boolean
    Public Property ProductCode As String
    Public Property ClientMachine As String
    Public Property RemoteTimeOut As Integer = 10
End Class
