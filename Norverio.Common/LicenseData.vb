' Holds a license state, which starts as NotLicensed, and a MAC address that is read once when the
' object is created.
Imports Norverio.LicenseService.Interfaces

Public Class LicenseData

    Private mMACAddress As String
    Public ReadOnly Property MACAddress As String
        Get
            Return mMACAddress
        End Get
    End Property
    Public Property State As EnumLicenseState = EnumLicenseState.NotLicensed

    Public Sub New()
        ' Nothing when GetMAC yields no entries.
        mMACAddress = AddressHelper.GetMAC(Environment.MachineName).FirstOrDefault
    End Sub
End Class
