''' <summary>
''' Error codes; only NoLicenseFileFound is tested here, to trigger a trial-license attempt.
''' </summary>
Public Enum EnumErrorCode
    MaximumSeatsUsed = 1
    MaintenanceExpired = 2
    NoLicenseFileFound = 3
    InvalidRequest = 4
    UnexpectedError = 5
End Enum
