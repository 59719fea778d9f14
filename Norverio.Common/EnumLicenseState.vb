''' <summary>
''' License outcomes; LicenseManager assigns only ValidLicense or TrialLicense from these values.
''' </summary>
Public Enum EnumLicenseState
    NotLicensed
    ValidLicense
    TrialLicense
    MaintenanceExpired
End Enum
