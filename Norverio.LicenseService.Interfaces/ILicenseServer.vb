Imports System.ServiceModel


''' <summary>
''' Interface die vom Server bereit gestellt wird
''' </summary>
<ServiceContract()> _
    Public Interface ILicenseServer


        ''' <summary>
        ''' Hier wird vom Server eine Lizenz geliehen
        ''' </summary>
        ''' <param name="LicenseRequest">Usermessage und XML der Benutzerdaten im XML Format</param>
        ''' <returns>Benutzermessage als XML im XMLFormat</returns>
        <OperationContract()> _
        Function GetLicense(ByVal LicenseRequest As String) As String

        ''' <summary>
        ''' Hier wird eine geliehene Lizenz an den Server zurückgegeben
        ''' </summary>
        ''' <param name="LicenseRequest">Usermessage und XML der Benutzerdaten im XML Format</param>
        <OperationContract()> _
        Sub ReturnLicense(ByVal LicenseRequest As String)

        ''' <summary>
        ''' Statusabfrage der verfügbaren Lizenzen
        ''' </summary>
        <OperationContract()> _
        Function StatusInquiry() As String
        ''' <summary>
        ''' Hier wird vom Server eine TrialLizenz geliehen
        ''' </summary>
        ''' <param name="LicenseRequest">Usermessage und XML der Benutzerdaten im XML Format</param>
        ''' <returns>Benutzermessage als XML im XMLFormat</returns>
        <OperationContract()> _
        Function GetTrialLicense(ByVal LicenseRequest As String) As String
    End Interface
