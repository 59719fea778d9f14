Option Explicit On


''' <summary>
''' Public entry point for ILicenseServer. Each call forwards the request string to the shared
''' LicenseHandler and returns its reply unchanged. The constructor sets the file paths on that
''' shared handler, so creating another LicenseServer redirects every existing one, while products
''' already cached stay cached.
''' </summary>
Public Class LicenseServer
    Implements Norverio.LicenseService.Interfaces.ILicenseServer

    Public Sub New(ByVal LicenseFile As String, ByVal TrialFile As String)
        LicenseHandler.GetHandler.Init(LicenseFile, TrialFile)
    End Sub

    Public Function GetLicense(ByVal LicenseRequest As String) As String Implements Norverio.LicenseService.Interfaces.ILicenseServer.GetLicense
        Dim strOutput As String

        strOutput = LicenseHandler.GetHandler.GetLicense(LicenseRequest)

        Return strOutput
    End Function

    Public Sub ReturnLicense(ByVal LicenseRequest As String) Implements Norverio.LicenseService.Interfaces.ILicenseServer.ReturnLicense
        LicenseHandler.GetHandler.ReturnLicense(LicenseRequest)
    End Sub

    Public Function StatusInquiry() As String Implements Norverio.LicenseService.Interfaces.ILicenseServer.StatusInquiry
        Dim strOutput As String

        strOutput = LicenseHandler.GetHandler.StatusInquiry

        Return strOutput
    End Function

    Public Function GetTrialLicense(ByVal LicenseRequest As String) As String Implements Norverio.LicenseService.Interfaces.ILicenseServer.GetTrialLicense
        Dim strOutput As String

        strOutput = LicenseHandler.GetHandler.GetTrialLicense(LicenseRequest)

        Return strOutput
    End Function
End Class
