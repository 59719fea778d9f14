''' <summary>
''' Result of LicenseManager.CheckLicenseSilent: Error with its message, or the license state found.
''' </summary>
Public Class CheckResult
    Public Property [Error] As Boolean
    Public Property ErrorMessage As String
    Public Property LicenseState As EnumLicenseState = EnumLicenseState.NotLicensed
End Class
