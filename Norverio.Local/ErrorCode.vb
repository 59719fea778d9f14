Option Explicit On


''' <summary>
''' Numeric codes that LicenseHandler puts in brackets inside its ERROR replies.
''' </summary>
Public Class ErrorCode
    Public Const MAXIMUM_SEATS_USED As Integer = 1
    Public Const MAINTENCANCE_EXPIRED As Integer = 2
    Public Const NO_LICENSEFILE_FOUND As Integer = 3
    Public Const INVALID_REQUEST As Integer = 4
    Public Const UNEXPECTED_ERROR As Integer = 5

End Class
