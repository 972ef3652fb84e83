Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Compress and decompress DataSets
''' </summary>
Public Class DSCompression
    ''' <summary>
    ''' The bytes are deflated BinaryFormatter output, so only DecompressDataSet or
    ''' Compression.Decompress can read them back.
    ''' </summary>
    Public Shared Function CompressDataSet(ByVal recDS As System.Data.DataSet) As Byte()
        Return Compression.Compress(recDS)
    End Function

    Public Shared Function DecompressDataSet(ByVal compressedDS As Byte()) As DataSet
        Return CType(Compression.Decompress(compressedDS, New DataSetBinder), DataSet)
    End Function
End Class

''' <summary>
''' Compress and decompress Objects
''' </summary>
Public Class Compression
    ''' <summary>
    ''' Wrapper function to handle the actual compression.
    ''' First serializes the object, then compresses it.
    ''' </summary>
    ''' <param name="o"></param>
    ''' <returns>Compressed byte array representing object passed.</returns>
    Public Shared Function Compress(ByVal o As Object) As Byte()

        Dim oFormat As New BinaryFormatter
        Dim oBytes As Byte()
        Using oStream As New MemoryStream
            oFormat.Serialize(oStream, o)
            ' ToArray copies the serialized bytes, so the stream can be emptied and reused as
            ' the deflate target without losing them.
            oBytes = oStream.ToArray
            oStream.SetLength(0)
            ' Disposing the DeflateStream writes its final block and closes oStream.
            ' MemoryStream.ToArray still works on a closed stream, so the return below sees
            ' complete data.
            Using dStream As New DeflateStream(oStream, CompressionMode.Compress)
                dStream.Write(oBytes, 0, oBytes.Length)
            End Using
            Return oStream.ToArray
        End Using
    End Function

    ''' <summary>
    ''' Wrapper function to handle the actual decompression &amp; deserialization.
    ''' </summary>
    ''' <param name="oBytes"></param>
    ''' <param name="binder">When given, limits the types that are read back.</param>
    ''' <returns>Decompressed obect.  Must be casted to the original type.</returns>
    Public Shared Function Decompress(ByVal oBytes As Byte(), Optional ByVal binder As System.Runtime.Serialization.SerializationBinder = Nothing) As Object

        Dim oByteArray As Byte()
        Using oStream As New MemoryStream(oBytes)
            oStream.Position = 0
            ' leaveOpen keeps oStream open after the DeflateStream is disposed. The outer
            ' Using still disposes it.
            Using dStream As New DeflateStream(oStream, CompressionMode.Decompress, True)
                oByteArray = ReadFullStream(dStream)
            End Using
            Using expandedOStream As New MemoryStream(oByteArray)
                expandedOStream.Position = 0
                Dim oFormat As New BinaryFormatter With {.Binder = binder}
                Return oFormat.Deserialize(expandedOStream)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Compress string to gzip byte array (for cache storage)
    ''' </summary>
    ''' <param name="value">string value</param>
    ''' <returns>compressed byte array</returns>
    Public Shared Function GZip(ByVal value As String) As Byte()
        Dim byteArray As Byte() = Encoding.UTF8.GetBytes(value)

        Using msOut As New MemoryStream()
            Using sw As New GZipStream(msOut, CompressionMode.Compress)
                sw.Write(byteArray, 0, byteArray.Length)
                sw.Close()
            End Using
            byteArray = msOut.ToArray()
            msOut.Close()
        End Using

        Return byteArray
    End Function

    ''' <summary>
    ''' Unzip gzip byte data back to string for rendering
    ''' </summary>
    ''' <param name="byteArray">byte array to be unzipped</param>
    ''' <returns></returns>
    Public Shared Function UnGZip(ByVal byteArray As Byte()) As String
        ' New Byte(c) allocates c + 1 = 1025 bytes, and each read asks for at most c of them.
        ' Reading stops at the first read that returns no bytes.
        Dim c As Integer = 1024

        Dim strBuilder As StringBuilder = New StringBuilder()
        Dim utf8Decoder As Decoder = Encoding.UTF8.GetDecoder()
        Dim chars As Char() = New Char(Encoding.UTF8.GetMaxCharCount(c)) {}
        Using msIn As MemoryStream = New MemoryStream(byteArray)
            Using sr As GZipStream = New GZipStream(msIn, CompressionMode.Decompress)
                Do
                    Dim buffer As Byte() = New Byte(c) {}
                    Dim l As Integer = 0
                    l = sr.Read(buffer, 0, c)
                    If (l > 0) Then
                        Dim n As Integer = utf8Decoder.GetChars(buffer, 0, l, chars, 0)
                        strBuilder.Append(chars, 0, n)
                    End If

                    If (l <= 0) Then
                        Exit Do
                    End If
                Loop

                sr.Close()
            End Using

            msIn.Close()
        End Using

        Return strBuilder.ToString()
    End Function

    Private Shared Function ReadFullStream(ByVal zipStream As Stream) As Byte()
        ' A VB array bound is the upper index, so this buffer is 32769 bytes. Reading goes on
        ' until Read returns zero, since one read may return less than the buffer size.
        Dim tempBuffer(32768) As Byte
        Using outputStream As New MemoryStream
            Dim totalRead As Integer = zipStream.Read(tempBuffer, 0, tempBuffer.Length)
            While (totalRead > 0)
                outputStream.Write(tempBuffer, 0, totalRead)
                totalRead = zipStream.Read(tempBuffer, 0, tempBuffer.Length)
            End While
            Return outputStream.ToArray
        End Using
    End Function

End Class
