Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography


''' <summary>
''' Wraps Triple DES encryption and decryption, hex conversion and MD5 hashing, which protect the
''' license records, trial records, client requests and replies. Encrypt takes a UTF-8 string or raw
''' bytes and runs them through a TripleDES CryptoStream into a memory buffer. Decrypt reverses this
''' and decodes the result as UTF-8. HexStrToByte and ByteToHexStr move those bytes to and from the
''' two-digit hex text that callers store and send, and StringToMD5 gives an MD5 digest in the same
''' hex form.
''' </summary>
Class CryptoService


    Friend Function Encrypt(ByVal key As Byte(), ByVal iv As Byte(), ByVal plainText As String) As Byte()

        ' Convert the plaintext string to a byte array. 
        Dim toEncryptArray() As Byte
        Dim utfD As New UTF8Encoding
        toEncryptArray = utfD.GetBytes(plainText)
        ' Delegates to the byte overload, so string and byte callers share one cipher path. Key
        ' and IV must have valid TripleDES sizes, 16 or 24 bytes and 8 bytes, or CreateEncryptor
        ' throws.
        Return Encrypt(key, iv, toEncryptArray)

    End Function

    Friend Function Encrypt(ByVal key As Byte(), ByVal iv As Byte(), ByVal inputInBytes As Byte()) As Byte()


        Dim des As New TripleDESCryptoServiceProvider
        Dim desdencrypt As ICryptoTransform = des.CreateEncryptor(key, iv)

        Dim ms As New MemoryStream
        Dim cryptostream As New CryptoStream(ms, desdencrypt, CryptoStreamMode.Write)
        cryptostream.Write(inputInBytes, 0, inputInBytes.Length)
        ' FlushFinalBlock writes the padded last block; without it the buffer would lack that
        ' block. With the default PKCS7 padding, output length is input length rounded up to the
        ' next multiple of 8, so 13 bytes give 16 and 16 bytes give 24.
        cryptostream.FlushFinalBlock()
        ' Rewinds the memory stream so the whole ciphertext can be copied into an array sized from
        ' its length.
        ms.Position = 0
        Dim encrypted(ms.Length - 1) As Byte
        ms.Read(encrypted, 0, ms.Length)
        cryptostream.Close()
        Return encrypted

    End Function

    ''' <summary>
    ''' Mirrors Encrypt but returns an empty string for a Nothing input. A wrong key, a wrong IV or
    ''' damaged input usually makes FlushFinalBlock throw a CryptographicException, which the
    ''' callers in LicenseHandler catch.
    ''' </summary>
    Friend Function Decrypt(ByVal key As Byte(), ByVal iv As Byte(), ByVal inputInBytes As Byte()) As String

        Dim plaintext As String = ""
        If Not inputInBytes Is Nothing Then

            Dim utfD As New UTF8Encoding
            Dim des As New TripleDESCryptoServiceProvider
            Dim desdencrypt As ICryptoTransform = des.CreateDecryptor(key, iv)
            Dim ms As New MemoryStream
            Dim cryptostream As New CryptoStream(ms, desdencrypt, CryptoStreamMode.Write)
            cryptostream.Write(inputInBytes, 0, inputInBytes.Length)
            cryptostream.FlushFinalBlock()
            ms.Position = 0

            Dim decryptedBytes(ms.Length - 1) As Byte
            ms.Read(decryptedBytes, 0, ms.Length)
            cryptostream.Close()

            Dim utf As New UTF8Encoding
            plaintext = utf.GetString(decryptedBytes)

        End If

        Return plaintext
    End Function

    ''' <summary>
    ''' Parses pairs of hex digits in either case into bytes and ignores an odd trailing character,
    ''' so "0A1F3" gives {&amp;H0A, &amp;H1F}. Input shorter than two characters leaves the result
    ''' unassigned, so Nothing is returned.
    ''' </summary>
    Friend Function HexStrToByte(ByVal Input As String) As Byte()
        Dim intLength As Integer
        Dim intIndex As Integer

        intLength = Input.Length \ 2
        If intLength > 0 Then
            Dim bytResult As Byte() = New Byte((intLength - 1)) {}
            HexStrToByte = bytResult

            For intIndex = 0 To intLength - 1
                ' Mid is 1-based, so byte i reads characters 2i+1 and 2i+2.
                bytResult(intIndex) = Byte.Parse(Mid(Input, intIndex * 2 + 1, 2), Globalization.NumberStyles.HexNumber)
            Next intIndex
        End If
    End Function

    Friend Function ByteToHexStr(ByVal Input As Byte()) As String
        Dim intIndex As Integer
        Dim strReturn As String = ""

        For intIndex = 0 To Input.GetLength(0) - 1
            ' Hex drops leading zeros, so single-digit values are padded to keep exactly two
            ' upper-case characters per byte. For example, 10 becomes "0A", which HexStrToByte can
            ' read back.
            If Hex(Input(intIndex)).Length = 1 Then
                strReturn = strReturn & "0" & Hex(Input(intIndex))
            Else
                strReturn = strReturn & Hex(Input(intIndex))
            End If
        Next intIndex

        Return strReturn
    End Function

    ''' <summary>
    ''' Hashes the UTF-8 bytes of Input and returns 32 upper-case hex characters for the 16-byte
    ''' digest.
    ''' </summary>
    Friend Function StringToMD5(ByVal Input As String) As String
        Dim objMD5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim bytValue() As Byte
        Dim bytHash() As Byte
        Dim ByteString As String = ""
        Dim intIndex As Integer
        Dim strReturn As String = ""

        bytValue = System.Text.Encoding.UTF8.GetBytes(Input)
        bytHash = objMD5.ComputeHash(bytValue)


        'Convert each byte into HexString
        For intIndex = 0 To (bytHash.Length - 1)
            ByteString = Hex(bytHash(intIndex))

            If Len(ByteString) = 1 Then ByteString = "0" & ByteString
            strReturn = strReturn & ByteString
        Next

        Return strReturn
    End Function

End Class
