Imports System.Guid
Imports System.Collections.Generic

''' <summary>
''' Holds one product's license data and its seat total, summed over distinct license GUIDs.
''' LicenseHandler creates it from the first record for a product code and calls AddSeats for each
''' record that matches this machine. GetLicense then reads Seats and Maintenance to decide.
''' </summary>
Class LicenseInfo
    Private mProductCode As String
    Private mProductName As String
    Private mServerName As String
    Private mMacAddress As String
    Private mMaintenance As DateTime
    Private mSeats As Integer
    Private mLicenceIDList As New List(Of Guid)

    Friend Sub New(ByVal ProductCode As String, ByVal ProductName As String, ByVal ServerName As String, ByVal MACAddress As String, ByVal Maintenance As DateTime)
        mProductCode = ProductCode
        mProductName = ProductName
        mServerName = ServerName
        mMacAddress = MACAddress
        mMaintenance = Maintenance
    End Sub

    Public ReadOnly Property ProductCode() As String
        Get
            Return mProductCode
        End Get
    End Property

    Public ReadOnly Property ProductName() As String
        Get
            Return mProductName
        End Get
    End Property

    Public ReadOnly Property ServerName() As String
        Get
            Return mServerName
        End Get
    End Property

    Public ReadOnly Property MACAddress() As String
        Get
            Return mMacAddress
        End Get
    End Property

    Friend ReadOnly Property Seats() As Integer
        Get
            Return mSeats
        End Get
    End Property

    Friend ReadOnly Property Maintenance() As DateTime
        Get
            Return mMaintenance
        End Get
    End Property

    ''' <summary>
    ''' Each GUID counts once, so reading the same record again leaves Seats unchanged. Two 1-seat
    ''' records with different GUIDs give 2.
    ''' </summary>
    Friend Sub AddSeats(ByVal LicenceID As Guid, ByVal Seats As Integer)
        If Not mLicenceIDList.Contains(LicenceID) Then
            mLicenceIDList.Add(LicenceID)
            mSeats += Seats
        End If
    End Sub
End Class
