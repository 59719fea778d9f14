Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Norverio.LicenseService.Interfaces

Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Channels.Http


''' <summary>
''' Gets, returns and checks trial licenses through a license server object. That object is either
''' loaded in-process from a local assembly or reached over .NET Remoting TCP. Each exchange is a
''' semicolon-separated string, Triple-DES encrypted and sent as hex. Init must run before
''' CheckLicence, ReturnLicence or GetTrialLicense, because they all call through mLicenseServer.
''' Failures are not thrown to the caller; they are stored for ErrorMessage, ErrorCode and
''' TrialErrorMessage and raised through LogErrorMessage.
''' </summary>
Friend Class LicenseHandler
    Friend Event LogErrorMessage(ByVal Message As String)
    Friend Event LogDebugMessage(ByVal Message As String)

    'Set to the 24-byte key and 8-byte IV shared with the license server
    Private COMMKEY() As Byte = New Byte(23) {}
    Private COMMIV() As Byte = New Byte(7) {}
    Private mLicenseServer As ILicenseServer
    Private mError As String
    Private mErrorCode As EnumErrorCode
    Private mTrialError As String
    ''' <summary>
    ''' Becomes True only after the local server object is created, or after a remote ping returns
    ''' without an exception inside the timeout.
    ''' </summary>
    Private mConnected As Boolean = False
    Private mLocalMode As Boolean = False
    ''' <summary>
    ''' Maps a client name to the session key CheckLicence received, which ReturnLicence sends back
    ''' and then removes. Dictionary.Add throws on a second CheckLicence for the same client, and
    ''' CheckLicence turns that into an error message and False.
    ''' </summary>
    Private mSessions As New Dictionary(Of String, String)
    Private mSettings As Settings
    Private mChannel As TcpClientChannel
    ''' <summary>
    ''' Written by the ping thread and read by TestConnection after Join, so the result crosses
    ''' threads through this field.
    ''' </summary>
    Private mTestException As Exception

    Friend Sub New(ByVal Settings As Settings)
        mSettings = Settings
        mLocalMode = mSettings.LocalMode
    End Sub

    Friend Sub Init()
        If mLocalMode Then
            InitLocal()
        Else
            InitRemote()
        End If
    End Sub

    Private Sub InitLocal()
        RaiseEvent LogDebugMessage("LicenseHandler.InitLocal [START]")
        Dim sr As StreamWriter = Nothing
        Dim AssemblyFileName = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        AssemblyFileName = Path.Combine(AssemblyFileName, "Norverio.Local.dll")
        ' The server assembly is loaded only when its MD5 matches mSettings.LocalMD5 as uppercase
        ' hex without dashes, the form MD5FileHash returns; otherwise mLicenseServer stays Nothing
        ' and Connected stays False.
        If File.Exists(AssemblyFileName) AndAlso MD5FileHash(AssemblyFileName) = mSettings.LocalMD5 Then
            Try
                ' Creates the type by name with case-insensitive lookup, passing the license file
                ' and trial file paths to its constructor.
                Dim oh As ObjectHandle = Activator.CreateInstanceFrom(AssemblyFileName, "Norverio.Local.LicenseServer", True, Reflection.BindingFlags.Default, Nothing, New Object() {mSettings.LicenseFile, mSettings.TrialFile}, Globalization.CultureInfo.CurrentCulture, Nothing)
                mLicenseServer = DirectCast(oh.Unwrap, ILicenseServer)
                mConnected = True
                ' An empty trial file is created if none exists; a failure here is only logged and
                ' does not undo mConnected.
                If File.Exists(mSettings.TrialFile) = False Then
                    Try
                        sr = File.CreateText(mSettings.TrialFile)
                    Catch ex As Exception
                        RaiseEvent LogErrorMessage("LicenseHandler.InitLocal: " & ex.ToString)
                    Finally
                        If sr IsNot Nothing Then sr.Close()
                    End Try
                End If
            Catch ex As Exception
                RaiseEvent LogErrorMessage("LicenseHandler.InitLocal: " & ex.ToString)
            End Try
        End If
        RaiseEvent LogDebugMessage("LicenseHandler.InitLocal [END]")
    End Sub

    Private Sub InitRemote()
        InitWCFConnection(mSettings.ServerName, mSettings.Port)
    End Sub

    Private Sub InitWCFConnection(ByVal ServerName As String, ByVal Port As Integer)
        RaiseEvent LogDebugMessage("LicenseHandler.InitWCFConnection [START]")
        Dim Url As String
        Try
            Dim theTCPChannel As Integer = Port
            ' Reuses a channel already registered under this name, so a second Init or a second
            ' handler does not try to register the same channel name again.
            mChannel = CType(Channels.ChannelServices.GetChannel("NorverioLicenseServerChannel"), TcpClientChannel)
            If mChannel Is Nothing Then
                Dim Settings As IDictionary = New Hashtable
                Dim BinarySinkProvider As New BinaryClientFormatterSinkProvider
                Settings.Item("port") = 0
                Settings.Item("name") = "NorverioLicenseServerChannel"
                mChannel = New TcpClientChannel(Settings, BinarySinkProvider)
                ChannelServices.RegisterChannel(mChannel, False)
            End If
            Url = "tcp://" & ServerName & ":" & Trim(Str(Port)) & "/NorverioLicenseServer"
            ' GetObject only builds a proxy without contacting the server, so TestConnection makes
            ' a real call to find out whether the server answers.
            mLicenseServer = CType(Activator.GetObject(GetType(ILicenseServer), Url), ILicenseServer)
            mConnected = TestConnection()
        Catch ex As Exception
            RaiseEvent LogErrorMessage("LicenseHandler.InitWCFConnection: " & ex.ToString)
        End Try
        RaiseEvent LogDebugMessage("LicenseHandler.InitWCFConnection [END]")
    End Sub

    Private Function TestConnection() As Boolean
        RaiseEvent LogDebugMessage("LicenseHandler.TestConnection [START]")
        TestConnection = False

        ' The ping runs on its own thread so a hanging remote call can be bounded; RemoteTimeOut 5
        ' waits 5000 ms. On timeout the result is False and the thread is left running.
        Dim PingThread As New Threading.Thread(AddressOf PingServer)
        PingThread.Start()
        If PingThread.Join(mSettings.RemoteTimeOut * 1000) Then
            TestConnection = mTestException Is Nothing
        Else
            RaiseEvent LogDebugMessage("LicenseHandler.TestConnection.TimeOut [" & CStr(mSettings.RemoteTimeOut) & "]")
        End If

        RaiseEvent LogDebugMessage("LicenseHandler.TestConnection [END]")
        RaiseEvent LogDebugMessage("LicenseHandler.TestConnection [Result: " & CStr(TestConnection) & "]")
    End Function

    Private Sub PingServer()
        RaiseEvent LogDebugMessage("LicenseHandler.PingServer [START]")
        Dim StatusInquiry As String
        Try
            ' The returned text is not used; only whether the call throws matters.
            StatusInquiry = mLicenseServer.StatusInquiry
        Catch ex As Exception
            mTestException = ex
            RaiseEvent LogErrorMessage("LicenseHandler.PingServer: " & ex.ToString)
        End Try
        RaiseEvent LogDebugMessage("LicenseHandler.PingServer [END]")
    End Sub

    ''' <summary>
    ''' Sends "client;product;license key hex;build ticks" encrypted to the server. License key
    ''' bytes {&amp;H0A, &amp;HFF} for client "PC1" and product "P1" give "PC1;P1;0AFF;" followed by
    ''' the ticks. A reply starting with "ERROR" is kept as the error; any other reply is decrypted,
    ''' and its second field is stored as the session key. Returns True only in that second case.
    ''' </summary>
    Friend Function CheckLicence(ByVal ProductCode As String, ByVal ClientName As String) As Boolean
        mError = ""
        Dim LicData As New StringBuilder
        Dim AlertServer As Boolean = True
        Dim Success As Boolean = False
        Dim _ClientName As String = ClientName

        ' Falls back to the machine name, as ReturnLicence does, so both methods use the same key
        ' in mSessions.
        If _ClientName = "" Then
            _ClientName = My.Computer.Name
        End If

        Dim LicKey As String = ByteToHexStr(mSettings.LicKey)
        ' The executing assembly's build time travels to the server as DateTime ticks in the last
        ' field.
        Dim AssemblyTimestamp = BuildDateExtractor.GetBuildDateTime(Reflection.Assembly.GetExecutingAssembly().Location)

        LicData.Append(_ClientName)
        LicData.Append(";")
        LicData.Append(ProductCode)
        LicData.Append(";")
        LicData.Append(LicKey)
        LicData.Append(";")
        LicData.Append(AssemblyTimestamp.Ticks)

        Try

            Dim HexStr As String = ByteToHexStr(Encrypt(COMMKEY, COMMIV, LicData.ToString)) 'Encrypt Message
            Dim LiceResult = mLicenseServer.GetLicense(HexStr)
            If LiceResult.StartsWith("ERROR") Then
                mError = LiceResult
                ' The server error text is expected to carry a numeric code in square brackets;
                ' see GetErrorCodeFromMessage.
                mErrorCode = GetErrorCodeFromMessage(LiceResult)
            Else
                Dim Decrypted As String = Decrypt(COMMKEY, COMMIV, HexStrToByte(LiceResult))
                ' A decrypted reply with fewer than two fields throws here, and the Catch below
                ' turns that into the error message.
                Dim SessionKey = Decrypted.Split(CChar(";"))(1)
                mSessions.Add(_ClientName, SessionKey)
                Success = True
                AlertServer = False
            End If

        Catch ex As Exception
            mError = ex.Message
            If ex.InnerException IsNot Nothing Then mError = mError & vbCrLf & ex.InnerException.ToString
            RaiseEvent LogErrorMessage("LicenseHandler.CheckLicence: " & ex.ToString)
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Sends "client;product;session key" encrypted. If the client has no stored session,
    ''' TryGetValue leaves SessionKey as Nothing, Append adds nothing, and the message ends with a
    ''' semicolon.
    ''' </summary>
    Friend Sub ReturnLicence(ByVal ProductCode As String, ByVal ClientName As String)
        mError = ""
        Try
            Dim LicData As New StringBuilder
            Dim _ClientName As String = ClientName
            If _ClientName = "" Then
                _ClientName = My.Computer.Name
            End If
            Dim SessionKey As String = ""
            mSessions.TryGetValue(_ClientName, SessionKey)
            LicData.Append(_ClientName)
            LicData.Append(";")
            LicData.Append(ProductCode)
            LicData.Append(";")
            LicData.Append(SessionKey)
            Dim HexStr As String = ByteToHexStr(Encrypt(COMMKEY, COMMIV, LicData.ToString))
            mLicenseServer.ReturnLicense(HexStr)
            ' The session is dropped only after the server call returns; if ReturnLicense throws,
            ' the entry stays in mSessions.
            If mSessions.ContainsKey(_ClientName) Then mSessions.Remove(_ClientName)
        Catch ex As Exception
            mError = ex.Message
            If ex.InnerException IsNot Nothing Then mError = mError & vbCrLf & ex.InnerException.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Returns -1 on a server error, an exception, or a reply without exactly two fields; returns 0
    ''' when the trial has expired and 1 while it is running. Both 0 and 1 show the trial dialog
    ''' first.
    ''' </summary>
    Friend Function GetTrialLicense(ByVal ProductCode As String, ByVal InitTrial As Boolean) As Integer
        GetTrialLicense = -1
        mTrialError = ""
        Dim LicData As New StringBuilder
        Dim AlertServer As Boolean = True
        Dim LicKey As String = ByteToHexStr(mSettings.LicKey)
        Dim TrialCode As String = "47DE869F90466877EA8D29FA41CCC9A8"
        ' The first request uses the fixed code; later requests send the trial key stored in
        ' settings by an earlier successful call.
        If InitTrial = False Then TrialCode = mSettings.TrialCode

        LicData.Append(TrialCode)
        LicData.Append(";")
        LicData.Append(ProductCode)
        LicData.Append(";")
        LicData.Append(LicKey)

        Try
            Dim HexStr As String = ByteToHexStr(Encrypt(COMMKEY, COMMIV, LicData.ToString))
            Dim LiceResult = mLicenseServer.GetTrialLicense(HexStr)
            If LiceResult.StartsWith("ERROR") Then
                mTrialError = LiceResult
                Exit Function
            Else
                Dim Decrypted As String = Decrypt(COMMKEY, COMMIV, HexStrToByte(LiceResult))
                Dim TrialData() As String = Decrypted.Split(CChar(";"))
                ' The decrypted reply must be exactly "start ticks;trial key". Any other field
                ' count falls through to the end of the function with -1.
                If TrialData.GetUpperBound(0) = 1 Then
                    Dim dTrialStart As DateTime = New DateTime(CLng(TrialData(0)))
                    Dim sTrialKey As String = TrialData(1)
                    ' Only calendar dates are compared. A start 30 days before today gives
                    ' TotalDays 30, which is not over 30, so the trial is still running with 0
                    ' days left; 31 days means it has expired.
                    Dim dtt As TimeSpan = Now.Date.Subtract(dTrialStart.Date)
                    If dtt.TotalDays > 30 Then
                        Dim TrialLicense As New frmTrialLicense
                        TrialLicense.Init(0, mSettings.ApplicationName, mSettings.ApplicationIcon, mSettings.LocalMode, mSettings.MessageBoxInfoTitle)
                        TrialLicense.ShowDialog()
                        ' In local mode the dialog can return a license file path chosen by the
                        ' user, and it replaces the configured one.
                        If mSettings.LocalMode AndAlso TrialLicense.LicenseFileName <> "" Then
                            mSettings.LicenseFile = TrialLicense.LicenseFileName
                        End If
                        mTrialError = "Trial expired (" & CStr(dtt.Days) & ")"
                        Return 0
                    Else
                        Dim TrialLicense As New frmTrialLicense
                        ' Days left is 30 minus the days elapsed, floored at 0, so 12 elapsed days
                        ' shows 18.
                        TrialLicense.Init(CInt(Math.Max(30 - dtt.TotalDays, 0)), mSettings.ApplicationName, mSettings.ApplicationIcon, mSettings.LocalMode, mSettings.MessageBoxInfoTitle)
                        TrialLicense.ShowDialog()
                        If mSettings.LocalMode AndAlso TrialLicense.LicenseFileName <> "" Then
                            mSettings.LicenseFile = TrialLicense.LicenseFileName
                        End If
                        ' Saving the key lets the next call with InitTrial False identify this
                        ' trial.
                        mSettings.TrialCode = sTrialKey
                        Return 1
                    End If
                End If
            End If

        Catch ex As Exception
            mTrialError = ex.Message
            If ex.InnerException IsNot Nothing Then mTrialError = mTrialError & vbCrLf & ex.InnerException.ToString
            RaiseEvent LogErrorMessage("LicenseHandler.GetTrialLicense: " & ex.ToString)
        End Try
    End Function

    Friend ReadOnly Property ErrorMessage() As String
        Get
            Return mError
        End Get
    End Property

    Friend ReadOnly Property ErrorCode() As EnumErrorCode
        Get
            Return mErrorCode
        End Get
    End Property

    Friend ReadOnly Property TrialErrorMessage() As String
        Get
            Return mTrialError
        End Get
    End Property

    Friend ReadOnly Property Connected() As Boolean
        Get
            Return mConnected
        End Get
    End Property

    ''' <summary>
    ''' Unregistering the channel means a later InitRemote finds no channel by that name and
    ''' registers a new one.
    ''' </summary>
    Friend Sub Close()
        mLicenseServer = Nothing
        If mChannel IsNot Nothing Then ChannelServices.UnregisterChannel(mChannel)
        mChannel = Nothing
    End Sub

    ''' <summary>
    ''' Reads the file in 8192-byte buffered chunks; BitConverter gives "0A-FF" and removing the
    ''' dashes gives "0AFF".
    ''' </summary>
    Private Function MD5FileHash(ByVal FileName As String) As String
        Dim md5obj As New MD5CryptoServiceProvider
        Dim fstream As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
        md5obj.ComputeHash(fstream)
        fstream.Close()
        Dim hash = md5obj.Hash
        Return Replace(BitConverter.ToString(hash), "-", "")
    End Function

    Private Function Encrypt(ByVal key() As Byte, ByVal iv() As Byte, ByVal plainText As String) As Byte()
        '1. Convert the string into a byte array.
        Dim UTF8Encoder As System.Text.UTF8Encoding = New System.Text.UTF8Encoding()
        Dim inputInBytes() As Byte = UTF8Encoder.GetBytes(plainText)

        Return Encrypt(key, iv, inputInBytes)
    End Function

    ''' <summary>
    ''' TripleDESCryptoServiceProvider defaults to CBC with PKCS7 padding, so output is padded up to
    ''' a multiple of 8 bytes: 20 input bytes become 24.
    ''' </summary>
    Private Function Encrypt(ByVal key() As Byte, ByVal iv() As Byte, ByVal inputInBytes() As Byte) As Byte()
        '2. Perform the encryption and create the stream.
        Dim crypticStream As New TripleDESCryptoServiceProvider
        Dim encryptor As ICryptoTransform = crypticStream.CreateEncryptor(key, iv)
        Dim memStream As New MemoryStream
        Dim crStream As New CryptoStream(memStream, encryptor, CryptoStreamMode.Write)

        crStream.Write(inputInBytes, 0, inputInBytes.Length)
        crStream.FlushFinalBlock()

        '3. Read the data out of the crypto stream.
        memStream.Position = 0
        ' The array is sized to the exact stream length, so the result carries no trailing zeros.
        Dim encryptedBytes(CInt(memStream.Length - 1)) As Byte
        memStream.Read(encryptedBytes, 0, CInt(memStream.Length))
        crStream.Close()
        Return encryptedBytes
    End Function

    ''' <summary>
    ''' Returns "" when HexStrToByte gave Nothing, which happens for input shorter than two
    ''' characters. A wrong key or damaged ciphertext throws CryptographicException at
    ''' FlushFinalBlock, and the callers' Try blocks catch it.
    ''' </summary>
    Private Function Decrypt(ByVal key() As Byte, ByVal iv() As Byte, ByVal inputInBytes() As Byte) As String
        If inputInBytes Is Nothing Then Return ""
        '1. Set up the encryption objects. 
        Dim UTF8Encoder As System.Text.UTF8Encoding = New System.Text.UTF8Encoding()
        Dim cryptic As New TripleDESCryptoServiceProvider
        Dim decryptor As ICryptoTransform = cryptic.CreateDecryptor(key, iv)
        Dim memStream As New MemoryStream
        Dim crStream As New CryptoStream(memStream, decryptor, CryptoStreamMode.Write)

        '2. Perform the decryption. 
        crStream.Write(inputInBytes, 0, inputInBytes.Length)
        crStream.FlushFinalBlock()

        '3. Read the memory stream and convert it back into a string. 
        memStream.Position = 0
        Dim plainTextBytes(CInt(memStream.Length - 1)) As Byte
        memStream.Read(plainTextBytes, 0, CInt(memStream.Length))
        crStream.Close()

        Dim UTF8Encoder2 As System.Text.UTF8Encoding = New System.Text.UTF8Encoding()
        Decrypt = UTF8Encoder2.GetString(plainTextBytes)
    End Function

    Private Function HexStrToByte(ByVal Input As String) As Byte()
        ' An odd trailing character is ignored: "0AF" gives n = 1 and the single byte &H0A.
        Dim n As Integer = Input.Length \ 2
        If n <= 0 Then Exit Function
        Dim Output(n - 1) As Byte
        For i As Integer = 0 To n - 1
            ' Mid counts from 1, so byte i is taken from characters 2i+1 and 2i+2.
            Output(i) = Byte.Parse(Mid(Input, i * 2 + 1, 2), Globalization.NumberStyles.HexNumber)
        Next
        HexStrToByte = Output
    End Function

    Private Function ByteToHexStr(ByVal Input() As Byte) As String
        Dim strOutput As String = ""
        For i As Integer = 0 To Input.GetLength(0) - 1
            ' Hex writes no leading zero, so single-digit values are padded: 10 becomes "A" and
            ' then "0A". The output is uppercase, which matches what HexStrToByte parses.
            If Hex(Input(i)).Length = 1 Then
                strOutput = strOutput & "0" & Hex(Input(i))
            Else
                strOutput = strOutput & Hex(Input(i))
            End If
        Next i
        Return strOutput
    End Function

    ''' <summary>
    ''' Takes the first "[" and the first "]". A message that is not an ERROR message, has the
    ''' brackets in the wrong order, or holds a non-numeric code returns UnexpectedError.
    ''' </summary>
    Private Function GetErrorCodeFromMessage(ByVal Message As String) As EnumErrorCode
        GetErrorCodeFromMessage = EnumErrorCode.UnexpectedError
        If Message.StartsWith("ERROR") AndAlso Message.Contains("[") AndAlso Message.Contains("]") Then
            Dim I1 = Message.IndexOf("[")
            Dim I2 = Message.IndexOf("]")
            If I1 < I2 Then
                ' For "ERROR [12] x", I1 = 6 and I2 = 9, so the length is 2 and sCode is "12".
                Dim sCode = Message.Substring(I1 + 1, (I2 - I1) - 1)
                If IsNumeric(sCode) Then
                    [Enum].TryParse(Of EnumErrorCode)(sCode, GetErrorCodeFromMessage)
                End If
            End If
        End If
    End Function

End Class
