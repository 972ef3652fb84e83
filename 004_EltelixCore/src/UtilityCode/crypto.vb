Option Strict On

Imports System.IO
Imports System.IO.Path
Imports System.Security.Cryptography
Imports System.Text
Imports Eltelix.Core.UtilityCode

Namespace UtilityCode

    '''-----------------------------------------------------------------------
    ''' <summary>
    ''' This class uses a symmetric key algorithm (Rijndael/AES, RC2, DES
    ''' or TripleDES) and a chosen key (password) to encrypt and
    ''' decrypt data.
    ''' </summary>
    ''' <remarks>
    ''' No error checking is done to ensure that the Source string has
    ''' been provided.
    ''' </remarks>
    '''-----------------------------------------------------------------------
    Public Class Crypto
        'a 256 bit IV upon which key stretching is based
        Private mbyIV As Byte() = _
            New Byte(31) {12, &HF1, 10, 21, 90, 74, 11, 39, 9, 91, 45, _
            78, &HBD, &HD3, &H85, 62, 121, 22, 101, 34, 90, 74, 121, _
            39, 93, 9, 45, 78, 1, &HD3, 33, &HA2}
        Dim moCryptoService As SymmetricAlgorithm

        Enum Providers
            DES
            RC2
            Rijndael
            TripleDES
        End Enum

        '-----------------------------------------------------------------------
        ' Creates an instance of the specified cryptographic service provider.
        '-----------------------------------------------------------------------
        Public Sub New(ByVal NetSelected As Providers)
            Select Case NetSelected
                Case Crypto.Providers.DES
                    moCryptoService = New DESCryptoServiceProvider()
                Case Crypto.Providers.RC2
                    moCryptoService = New RC2CryptoServiceProvider()
                Case Crypto.Providers.Rijndael
                    moCryptoService = New RijndaelManaged()
                Case Crypto.Providers.TripleDES
                    moCryptoService = New TripleDESCryptoServiceProvider()
            End Select
        End Sub

        '-----------------------------------------------------------------------
        ' Uses an externally created instance of a cryptographic service provider.
        '-----------------------------------------------------------------------
        Public Sub New(ByVal ServiceProvider As SymmetricAlgorithm)
            moCryptoService = ServiceProvider
        End Sub

        '-----------------------------------------------------------------------
        ' Uses the key specified and makes it legal for the algorithm
        ' being used.
        ' The method also resizes the initialization vector (IV) to the
        ' block size of the algorithm.
        '-----------------------------------------------------------------------
        Private Function GetLegalKey(ByVal Key As String) As Byte()
            Dim sTemp As String

            If (Not Key Is Nothing) AndAlso (Key.Length > 0) Then
                '-- Make sure that the key length is of legal size: a key
                '-- that is too long is cut, a key that is too short is padded.
                '-- The .NET crypto service providers only provide private key 
                '-- symmetric cryptography (Rijandael/AES, RC2, DES and TripleDES.
                '-- These all have a LegalKeySizes collection. Note that there 
                '-- is no such collection for the IV.
                '--
                If moCryptoService.LegalKeySizes.Length > 0 Then
                    Dim maxSize As Integer = moCryptoService.LegalKeySizes(0).MaxSize
                    If Key.Length * 8 > maxSize Then
                        sTemp = Key.Substring(0, CInt(maxSize / 8))
                    Else
                        Dim moreSize As Integer = moCryptoService.LegalKeySizes(0).MinSize
                        While (Key.Length * 8) > moreSize
                            moreSize += moCryptoService.LegalKeySizes(0).SkipSize
                        End While
                        sTemp = Key.PadRight(CInt(moreSize / 8), "X"c)
                    End If
                Else
                    sTemp = Key
                End If
            Else
                Throw New Exception("Invalid key specified")
            End If

            '-- IV should be the same size as the block.
            If moCryptoService.LegalBlockSizes.Length > 0 Then
                '-- Get the maximum legal block size
                Dim maxBlockSize As Integer = moCryptoService.LegalBlockSizes(0).MaxSize

                '-- Set the IV to the block size
                ReDim Preserve mbyIV(CInt(moCryptoService.BlockSize / 8 - 1))

                '-- Lower the IV length if it's too long
                If mbyIV.Length * 8 > maxBlockSize Then
                    ReDim Preserve mbyIV(CInt(maxBlockSize / 8 - 1))
                End If
            End If

            '-- Convert the key from string to byte array
            '-- THEN return it
            Return System.Text.Encoding.ASCII.GetBytes(sTemp)
        End Function

        '-----------------------------------------------------------------------
        ' The Encrypt function takes two strings as input and returns 
        ' an encrypted string.
        '-----------------------------------------------------------------------
        Public Function Encrypt(ByVal Source As String, _
        ByVal Key As String) As String
            '-- Convert the string into a byte array.
            Dim byteIn() As Byte = System.Text.Encoding.UTF8.GetBytes(Source)

            '-- Create a memory stream to the passed buffer.
            '-- Create a CryptoStream using the memory stream 
            '-- and the passed key and initialisation vector (IV).
            '-- Create the byte array to hold the encrypted data.
            '-- Make sure that close is called on the objects.
            Dim retVal() As Byte
            Dim oCryptStream As CryptoStream = Nothing
            Dim transform As ICryptoTransform
            Dim oInStream As New MemoryStream()

            '-- Set the private key and initialization vector.
            moCryptoService.Key = GetLegalKey(Key)
            moCryptoService.IV = mbyIV

            transform = moCryptoService.CreateEncryptor()
            Try
                '-- Create a CryptoStream using the MemoryStream 
                '-- and the passed key and initialization vector (IV).
                oCryptStream = New CryptoStream(oInStream, _
                    transform, CryptoStreamMode.Write)

                '-- Write out the encrypted value into the memory stream.
                With (oCryptStream)
                    .Write(byteIn, 0, byteIn.Length)
                    .FlushFinalBlock()
                End With

                '-- Read the encrypted value into a byte array.
                retVal = oInStream.ToArray()
            Finally
                If (Not oCryptStream Is Nothing) Then
                    oCryptStream.Close()
                    oCryptStream = Nothing
                End If

                If Not oInStream Is Nothing Then
                    oInStream.Close()
                    oInStream = Nothing
                End If
            End Try

            '-- Convert to string and return.
            Return System.Convert.ToBase64String(retVal)
        End Function

        '-----------------------------------------------------------------------
        ' The Decrypt function takes two strings, one representing an encrypted
        ' value and one representing the key used to encrypt it, and returns  
        ' the decrypted value.
        '-----------------------------------------------------------------------
        Public Function Decrypt(ByVal Source As String, _
        ByVal Key As String) As String
            Dim oTextStream As StreamReader = Nothing

            '-- Convert the string into a byte array.
            Dim byteIn() As Byte = System.Convert.FromBase64String(Source)

            '-- Create a memory stream to the passed buffer.
            '-- Create a CryptoStream using the memory stream 
            '-- and the passed key and initialisation vector (IV).
            Dim oInStream As New MemoryStream(byteIn)
            Dim bytes() As Byte = GetLegalKey(Key)
            moCryptoService.Key = bytes
            moCryptoService.IV = mbyIV

            Dim transform As ICryptoTransform = moCryptoService.CreateDecryptor()
            Dim oCryptStream As New CryptoStream(oInStream, _
            transform, CryptoStreamMode.Read)

            Dim sReturn As String = ""

            '-- Read the decrypted value.
            Try
                oTextStream = New StreamReader(oCryptStream)
                sReturn = oTextStream.ReadToEnd
            Catch ex As Exception
                'Key probably wasn't correct
            Finally
                If Not oTextStream Is Nothing Then
                    oTextStream.Close()
                    oTextStream = Nothing
                End If

                If Not oInStream Is Nothing Then
                    oInStream.Close()
                    oInStream = Nothing
                End If

                If Not oCryptStream Is Nothing Then
                    oCryptStream.Close()
                    oCryptStream = Nothing
                End If
            End Try
            Return sReturn
        End Function
    End Class

    Public Class MD5Hash
        Sub New(ByVal Source As String)
            m_sSource = Source
        End Sub

        Sub New()

        End Sub

        Property Source() As String
            Get
                Return m_sSource
            End Get
            Set(ByVal Value As String)
                m_sSource = Value
            End Set
        End Property

        Public Function GenerateHash(Optional ByVal ReturnAsHex As Boolean = False, Optional ByVal EncodingScheme As EncodingSchemes = EncodingSchemes.UTF8) As String
            Dim byteSource() As Byte = Nothing
            Select Case EncodingScheme
                Case EncodingSchemes.UNICODE
                    byteSource = System.Text.Encoding.Unicode.GetBytes(m_sSource)
                Case EncodingSchemes.UTF8
                    byteSource = System.Text.Encoding.UTF8.GetBytes(m_sSource)
            End Select

            Dim byteHash() As Byte = mMD5.ComputeHash(byteSource)

            If ReturnAsHex Then
                Dim hexString As New StringBuilder
                Dim i As Integer
                For i = 0 To byteHash.Length - 1
                    hexString.Append(Right(("00" & Hex(byteHash(i))), 2))
                Next
                Return hexString.ToString
            Else
                Return Convert.ToBase64String(byteHash)
            End If
        End Function

        Enum EncodingSchemes
            UTF8
            UNICODE
        End Enum

        Private m_sSource As String

        Private mMD5 As New MD5CryptoServiceProvider()
    End Class

    Public Module ByteConverter
        Public Function FromHexString(ByVal s As String) As Byte()
            Dim bytes(CInt(Len(s) / 2) - 1) As Byte

            Dim i As Integer
            For i = 0 To bytes.Length - 1
                bytes(i) = CByte(Val("&H" & s.Substring(i * 2, 2)))
            Next

            Return bytes
        End Function

        Public Function ToHexString(ByVal b() As Byte) As String
            Return Replace(BitConverter.ToString(b), "-", "")
        End Function


        Public Function ToBase64(ByVal oStream As Stream) As String
            Return ToBase64(FromStream(oStream))
        End Function

        Public Function ToBase64(ByVal b() As Byte) As String
            Return Convert.ToBase64String(b)
        End Function

        Public Function FromBase64(ByVal s As String) As Byte()
            Return Convert.FromBase64String(s)
        End Function

        '-----------------------
        Public Function ToEncodedBytes(ByVal s As String, ByVal encoding As Encoding) As Byte()
            Return encoding.GetBytes(s)
        End Function

        Public Function FromEncodedBytes(ByVal b() As Byte, ByVal encoding As Encoding) As String
            Dim decoder As Decoder = encoding.GetDecoder

            Dim srcLen As Integer = b.Length
            Dim chrsLen As Integer = decoder.GetCharCount(b, 0, srcLen)

            Dim c(chrsLen - 1) As Char

            decoder.GetChars(b, 0, srcLen, c, 0)

            Return New String(c)
        End Function

        Public Function FromASCIIBytes(ByVal b() As Byte) As String
            Return FromEncodedBytes(b, Encoding.ASCII)
        End Function

        Public Function ToASCIIBytes(ByVal s As String) As Byte()
            Return ToEncodedBytes(s, Encoding.ASCII)
        End Function

        Public Function FromUTF8Bytes(ByVal b() As Byte) As String
            Return FromEncodedBytes(b, Encoding.UTF8)
        End Function

        Public Function ToUTF8Bytes(ByVal s As String) As Byte()
            Return ToEncodedBytes(s, Encoding.UTF8)
        End Function

        Public Function ToUnicodeBytes(ByVal s As String) As Byte()
            Return ToEncodedBytes(s, Encoding.Unicode)
        End Function

        Public Function FromUnicodeBytes(ByVal b() As Byte) As String
            Return FromEncodedBytes(b, Encoding.Unicode)
        End Function

        Public Function FromStream(ByVal oStream As Stream) As Byte()
            'Reads the whole stream from the start into a byte array.
            Dim bBuf(CInt(oStream.Length - 1)) As Byte
            oStream.Position = 0
            Dim nRead As Integer = 0
            Dim n As Integer
            Do While nRead < bBuf.Length
                n = oStream.Read(bBuf, nRead, bBuf.Length - nRead)
                If n <= 0 Then Exit Do
                nRead += n
            Loop
            Return bBuf
        End Function
        '-----------------------------------------------------------
    End Module


End Namespace
