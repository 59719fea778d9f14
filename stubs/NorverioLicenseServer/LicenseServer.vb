' Stand-in for the remote Norverio licence server, a server program that is not part of this project.
' It serves ILicenseServer over .NET Remoting TCP at tcp://localhost:<port>/NorverioLicenseServer
' (binary formatter) and holds no licences: every licence and trial request is refused.
' Start: mono NorverioLicenseServer.exe [port]   (port 27000 by default)
Imports System.Collections
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports Norverio.LicenseService.Interfaces

Public Class RefusingLicenseServer
    Inherits MarshalByRefObject
    Implements ILicenseServer

    Private Const Refusal As String = "ERROR [3] No license file found."

    Public Function GetLicense(ByVal LicenseRequest As String) As String Implements ILicenseServer.GetLicense
        Console.WriteLine("GetLicense: refused")
        Return Refusal
    End Function

    Public Function GetTrialLicense(ByVal LicenseRequest As String) As String Implements ILicenseServer.GetTrialLicense
        Console.WriteLine("GetTrialLicense: refused")
        Return Refusal
    End Function

    Public Sub ReturnLicense(ByVal LicenseRequest As String) Implements ILicenseServer.ReturnLicense
    End Sub

    Public Function StatusInquiry() As String Implements ILicenseServer.StatusInquiry
        Return ""
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

Module Program
    Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 27000)
        Dim properties As IDictionary = New Hashtable
        properties("port") = port
        properties("name") = "NorverioLicenseServer"
        ChannelServices.RegisterChannel(New TcpServerChannel(properties, New BinaryServerFormatterSinkProvider()), False)
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(RefusingLicenseServer), "NorverioLicenseServer", WellKnownObjectMode.Singleton)
        Console.WriteLine("Licence server stand-in listening on tcp://localhost:" & port & "/NorverioLicenseServer")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
