Imports System.Net
Imports System.Guid
Imports System.Collections.Generic
Imports System.Net.IPAddress
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Serves license and trial requests from one shared instance, which GetHandler creates on first
''' use and Init points at the license and trial files. Each request arrives as hex text. It is
''' decrypted with the communication key and split on semicolons, then checked against license data.
''' Replies are encrypted the same way, or returned as plain text starting with ERROR. License
''' records are read only when a product is not yet cached; they are decrypted with the key carried
''' in the request and cached per product code. Seats accumulate only from records that match this
''' machine.
''' </summary>
Friend Class LicenseHandler
    ''' <summary>
    ''' Instance returned by GetHandler; every LicenseServer object shares it and its cache.
    ''' </summary>
    Private Shared sLicenseHandler As LicenseHandler

    Private mLicenseFile As String
    Private mTrialFile As String
 
    ''' <summary>
    ''' Maps product code to license data. AddLicenseToCache fills it and nothing here removes
    ''' entries, so products read before a later Init stay cached.
    ''' </summary>
    Private mLicenseInfoCache As New Dictionary(Of String, LicenseInfo)

    ' Crypto Service
    Private mCryptoService As New CryptoService


    ''' <summary>
    ''' Private so that GetHandler is the only way to obtain an instance.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Sub Init(ByVal LicenseFile As String, ByVal TrialFile As String)
        mLicenseFile = LicenseFile
        mTrialFile = TrialFile
    End Sub

    ''' <summary>
    ''' Rebuilds records that span several 30-character lines. A shorter non-empty line is appended
    ''' and closes the record; an empty or longer line closes it without being appended. Lines of
    ''' 30, 30 and 12 characters give one 72-character record. Lines that are not 30 long while no
    ''' record is open are skipped, and any exception ends reading silently.
    ''' </summary>
    Private Sub ReadLicenseFile(ByVal FileName As String, ByVal Key As String)
        Dim logImpLicJob As Boolean = False
        Dim strB64Licence As String = ""
        Dim isSWEtmp As StreamReader = Nothing


        If File.Exists(FileName) Then
            Try
                isSWEtmp = New StreamReader(FileName, System.Text.Encoding.UTF8)

                Do
                    Dim line As String
                    line = isSWEtmp.ReadLine

                    If Not logImpLicJob And line.Length = 30 Then   '1. Record
                        logImpLicJob = True
                        strB64Licence = line
                    ElseIf logImpLicJob And line.Length = 30 Then   'Folge-Satz
                        strB64Licence = strB64Licence & line
                    ElseIf logImpLicJob And line.Length > 0 And line.Length < 30 Then   'Letzter Satz(Teil)
                        strB64Licence = strB64Licence & line
                        logImpLicJob = False
                        AddLicenseToCache(strB64Licence, Key)
                    ElseIf logImpLicJob And line.Length <> 30 Then  'Fehler aufgetreten
                        logImpLicJob = False
                        AddLicenseToCache(strB64Licence, Key)
                    End If
                Loop Until isSWEtmp.EndOfStream

                ' A record still open at end of file is flushed, so the last record counts even
                ' without a short closing line.
                If logImpLicJob Then
                    logImpLicJob = False
                    AddLicenseToCache(strB64Licence, Key)
                End If
            Catch ex As Exception
            Finally
                If Not isSWEtmp Is Nothing Then isSWEtmp.Close()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Decrypts one hex record with the request's key and LICIV. A failed decrypt becomes an empty
    ''' string, which splits into a single field and is ignored.
    ''' </summary>
    Private Sub AddLicenseToCache(ByVal EncryptedData As String, ByVal Key As String)
        Dim KeyData As Byte() = mCryptoService.HexStrToByte(Key)
        Dim s As String
        
        Try
            s = mCryptoService.Decrypt(KeyData, LICIV, mCryptoService.HexStrToByte(EncryptedData))
        Catch ex As Exception
            s = ""
        End Try
        Dim LicenseData() = s.Split(";")

        ' Exactly eight semicolon fields: product name, code, entry, server, MAC, seats,
        ' maintenance and a GUID.
        If UBound(LicenseData) = 7 Then
            Dim ProductName As String = Trim(LicenseData(0))
            Dim ProductCode As String = Trim(LicenseData(1))
            Dim LicenceEntry As String = Trim(LicenseData(2))
            Dim ServerName As String = Trim(LicenseData(3))
            Dim MACAddress As String = Trim(LicenseData(4))
            Dim Seats As String = Trim(LicenseData(5))
            Dim Maintenance As String = Trim(LicenseData(6))
            Dim LicenceKEY As String = Trim(LicenseData(7))
            
            Try
                Dim LicenseInfo As LicenseInfo

                ' The first record for a product code creates the entry even when server or MAC do
                ' not match here, so a cached entry can hold zero seats. Maintenance text is
                ' converted to DateTime by this call; if conversion fails, the Catch below drops
                ' the record.
                If Not mLicenseInfoCache.TryGetValue(ProductCode, LicenseInfo) Then
                    LicenseInfo = New LicenseInfo(ProductCode, ProductName, ServerName, MACAddress, Maintenance)
                    mLicenseInfoCache.Add(ProductCode, LicenseInfo)
                End If

                Dim LocMachine As String = My.Computer.Name
                ' Seats count only when the record names this computer, compared
                ' case-insensitively, and one of its MAC strings equals the record's MAC.
                If LocMachine.ToUpperInvariant = ServerName.ToUpperInvariant Then
                    Dim Leaks As List(Of String)
                    Leaks = Norverio.LicenseService.Interfaces.AddressHelper.GetMAC(LocMachine)
                    ' Falls mehrere Adapter vorhanden sind, reicht eine Übereinstimmung
                    For Each toLeak As String In Leaks
                        If toLeak.ToUpperInvariant = MACAddress.ToUpperInvariant Then
                            ' Return stops after the first matching adapter, so a record is not
                            ' added once per adapter. A key that is not a GUID, or a seat count
                            ' that is not a number, throws, and the record is dropped.
                            LicenseInfo.AddSeats(New System.Guid(LicenceKEY), CInt(Seats))
                            Return
                        End If
                    Next
                End If

            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads the license file only when the product code is not cached yet; after that, later calls
    ''' ignore Key. The lookup is case-sensitive, and GetLicense passes an upper-cased code.
    ''' </summary>
    Private Function GetLicenseInfo(ByVal Key As String, ByVal ProductCode As String) As LicenseInfo
        Dim LicenseInfo As LicenseInfo = Nothing

        If mLicenseInfoCache Is Nothing OrElse Not mLicenseInfoCache.TryGetValue(ProductCode.Trim, LicenseInfo) Then
            ReadLicenseFile(mLicenseFile, Key)
            mLicenseInfoCache.TryGetValue(ProductCode.Trim, LicenseInfo)
        End If

        Return LicenseInfo
    End Function

    ''' <summary>
    ''' Expects the decrypted request as server;product;key;maintenance. A license is granted only
    ''' when the requested maintenance is not later than the licensed one and the summed seats equal
    ''' exactly 1. The reply is the server name and a new GUID, encrypted with the communication key
    ''' as hex.
    ''' </summary>
    Friend Function GetLicense(ByVal LicenseRequest As String) As String
        Dim strReturn As String = "ERROR"

        Try
            Dim s As String = mCryptoService.Decrypt(COMMKEY, COMMIV, mCryptoService.HexStrToByte(LicenseRequest))
            Dim RequestData() = s.Split(";")

            If RequestData.GetLength(0) = 4 Then
                Dim ServerName As String = RequestData(0).ToUpperInvariant
                Dim ProductCode As String = RequestData(1).ToUpperInvariant
                Dim Key As String = RequestData(2)
                Dim MaintenanceString As String = RequestData(3)
                Dim LicenseInfo As LicenseInfo = GetLicenseInfo(Key, ProductCode)

                If LicenseInfo IsNot Nothing Then
                    ' The string is converted to a Long tick count, so "0" gives
                    ' DateTime.MinValue; text that is not a number throws and becomes an
                    ' INVALID_REQUEST reply.
                    Dim MaintenanceDate As DateTime = New DateTime(MaintenanceString)
                    If MaintenanceDate <= LicenseInfo.Maintenance Then
                        If LicenseInfo.Seats = 1 Then
                            ' Licence OK: deliver encrypted license
                            strReturn = mCryptoService.ByteToHexStr(mCryptoService.Encrypt(COMMKEY, COMMIV, ServerName & ";" & System.Guid.NewGuid.ToString))
                        Else
                            strReturn = "ERROR [" & ErrorCode.MAXIMUM_SEATS_USED & "] Maximum seats used. (0," & LicenseInfo.Seats & ")"
                        End If
                    Else
                        ' Both dates are shown as yyyy-MM-dd, the first 10 characters of the
                        ' sortable "s" format.
                        strReturn = "ERROR [" & ErrorCode.MAINTENCANCE_EXPIRED & "] Maintenance expired. (" & MaintenanceDate.ToString("s").Substring(0, 10) & "," & LicenseInfo.Maintenance.ToString("s").Substring(0, 10) & ")"
                    End If
                Else
                    strReturn = "ERROR [" & ErrorCode.NO_LICENSEFILE_FOUND & "] No license file found."
                End If
            Else
                strReturn = "ERROR [" & ErrorCode.INVALID_REQUEST & "] Cannot decode request. (" & RequestData.GetLength(0) & ")"
            End If
        Catch ex As Exception
            ' Any failure, including bad hex or a wrong communication key, is reported as
            ' INVALID_REQUEST with the exception text.
            strReturn = "ERROR [" & ErrorCode.INVALID_REQUEST & "] " & ex.ToString
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Expects the decrypted request as product;id;key. Every successful path replies with
    ''' DateString;MD5(DateString), encrypted with the communication key, where DateString is a
    ''' stored tick count or "0". A product field equal to the MD5 of "INITALTRIAL" finds or starts
    ''' a trial. Any other value must be the MD5 of the stored date.
    ''' </summary>
    Friend Function GetTrialLicense(ByVal LicenseRequest As String) As String
        Dim strReturn As String = "ERROR"

        Try
            Dim s As String = mCryptoService.Decrypt(COMMKEY, COMMIV, mCryptoService.HexStrToByte(LicenseRequest))
            Dim RequestData() = s.Split(";")

            If RequestData.GetLength(0) = 3 Then
                Dim Key As String = RequestData(2)
                Dim KeyData As Byte() = mCryptoService.HexStrToByte(Key)
                Dim ProductCode As String = RequestData(0).ToUpperInvariant
                Dim RequestMD5 As String = RequestData(1).ToUpperInvariant
                Dim TrialFileName As String = mTrialFile
                Dim uuid As String = mCryptoService.StringToMD5("INITALTRIAL")
                Dim DateString As String

                If ProductCode = uuid Then
                    ' Without an existing trial file nothing is written and the reply carries "0";
                    ' new trials are only appended to a file that exists.
                    If (IO.File.Exists(TrialFileName)) Then
                        DateString = GetStoredTrialDate(Key, RequestMD5, TrialFileName)

                        ' No line is stored for this id, so a new encrypted line id;current ticks
                        ' is appended, and that tick count becomes the reply.
                        If DateString = "" Then
                            'ok trial reaktivieren
                            Dim sReactivateTrial As StreamWriter

                            Try
                                sReactivateTrial = New StreamWriter(TrialFileName, True)
                                DateString = Now.Ticks
                                Dim plainText As String = RequestMD5 & ";" & DateString
                                Dim encrText As String = mCryptoService.ByteToHexStr(mCryptoService.Encrypt(KeyData, LICIV, plainText))
                                sReactivateTrial.WriteLine(encrText)
                            Catch ex As Exception
                            Finally
                                If Not sReactivateTrial Is Nothing Then sReactivateTrial.Close()
                            End Try
                        End If
                    Else
                        DateString = "0"
                    End If
                Else
                    DateString = GetStoredTrialDate(Key, RequestMD5, TrialFileName)

                    ' The caller must send the MD5 of the stored date as the product field;
                    ' otherwise the reply carries "0".
                    If Not mCryptoService.StringToMD5(DateString) = ProductCode Then
                        DateString = "0"
                    End If
                End If

                ' For example, DateString "0" is sent as "0;" plus the 32-character MD5 of "0",
                ' then encrypted and hex-encoded.
                strReturn = mCryptoService.ByteToHexStr(mCryptoService.Encrypt(COMMKEY, COMMIV, DateString & ";" & mCryptoService.StringToMD5(DateString)))
            Else
                strReturn = "ERROR " & "Invalid license request."
            End If
        Catch ex As Exception
            strReturn = "ERROR " & ex.ToString
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Decrypts each line with Key and LICIV and returns the date of the first line that starts
    ''' with ProductCode, case-insensitively, and has exactly two fields. It returns an empty string
    ''' when no line matches, or when a line fails to decrypt before a match, because the exception
    ''' ends the scan.
    ''' </summary>
    Private Function GetStoredTrialDate(ByVal Key As String, ByVal ProductCode As String, ByVal TrialFileName As String) As String
        Dim KeyData As Byte() = mCryptoService.HexStrToByte(Key)
        Dim isTrialFile As StreamReader = Nothing
        Dim EncrData As String
        Dim s As String
        Dim DateString As String = ""

        Try
            isTrialFile = New StreamReader(TrialFileName, System.Text.Encoding.UTF8)

            Do
                EncrData = isTrialFile.ReadLine
                s = mCryptoService.Decrypt(KeyData, LICIV, mCryptoService.HexStrToByte(EncrData))

                If s.ToUpperInvariant.StartsWith(ProductCode.ToUpperInvariant) Then
                    Dim TrialData() = s.Split(";")
                    If TrialData.GetUpperBound(0) = 1 Then
                        DateString = TrialData(1)
                        Exit Do
                    End If
                End If
            Loop Until isTrialFile.EndOfStream

        Catch ex As Exception
        Finally
            If Not isTrialFile Is Nothing Then isTrialFile.Close()
        End Try
        Return DateString
    End Function

    Friend Sub ReturnLicense(ByVal LicenseRequest As String)
    End Sub


    ''' <summary>
    ''' Resolves the host through DNS and keeps only IPv4 addresses as text; a SocketException
    ''' yields an empty list.
    ''' </summary>
    Private Function GetIP(ByVal HostName As String) As List(Of String)
        Dim listIP As New List(Of String)
        Dim ipHEntry As IPHostEntry
        Dim useLoopback As Boolean
        Try
            ipHEntry = Dns.GetHostEntry(HostName)
            If Not ipHEntry Is Nothing And ipHEntry.AddressList.Length > 0 Then
                useLoopback = False
                For Each ipAddr As IPAddress In ipHEntry.AddressList
                    If Not ipAddr.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then Continue For
                    listIP.Add(ipAddr.ToString)
                Next
            End If
        Catch ex As SocketException
        End Try
        Return listIP
    End Function


    ''' <summary>
    ''' Asks the Windows ARP helper for the hardware address of each IPv4 address and formats it as
    ''' dash-separated hex pairs, such as 00-1A-2B-3C-4D-5E when SendARP reports 6 bytes.
    ''' </summary>
    Private Function GetMAC(ByVal HostName As String) As List(Of String)
        Dim listMAC As New List(Of String)
        Dim listIP As List(Of String) = GetIP(HostName)
        Dim strMAC As String
        Dim addr As IPAddress

        For Each ip As Object In listIP
            addr = IPAddress.Parse(ip)
            Dim macAddressLength As Integer
            Dim macAddr(6) As Byte
            macAddressLength = macAddr.Length
            Norverio.Local.LicenseHandler.SendARP(addr.Address, 0, macAddr, macAddressLength)
            strMAC = BitConverter.ToString(macAddr, 0, macAddressLength)
            listMAC.Add(Trim(strMAC))
        Next
        Return listMAC
    End Function

    Friend Function StatusInquiry() As String
        Return ""
    End Function

    ''' <summary>
    ''' Creates the shared instance on the first call and returns that same instance afterwards.
    ''' </summary>
    Friend Shared Function GetHandler() As LicenseHandler
        If sLicenseHandler Is Nothing Then
            sLicenseHandler = New LicenseHandler()
        End If
        Return sLicenseHandler
    End Function


    'API function declare
    Declare Function SendARP Lib "iphlpapi.dll" _
        (ByVal DestIP As UInt32, _
         ByVal SrcIP As UInt32, _
         ByVal pMacAddr() As Byte, _
         ByRef PhyAddrLen As Integer) _
     As Integer

End Class
