Imports System.IO
Imports System.ComponentModel
Imports System.IO.Compression
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams
Imports System.Data
Imports System.IO.Packaging


Public Class ZipLibrary
	Inherits System.ComponentModel.Component

	''' <summary>
	''' Zip the given Object that is Serializable.
	''' </summary>
	''' <param name="o">ISerialzable object to be zipped.</param>
	''' <returns>Byte array of zipped object.</returns>
	Public Shared Function Zip(ByVal o As ISerializable) As Byte()
		Dim bData As Byte()

		bData = SerializeObject(o)
		Return Zip(bData)
	End Function

	''' <summary>
	''' 'Compress the given byte array and return the compressed array.
	''' </summary>
	''' <param name="b">Byte array to be compressed.</param>
	''' <returns>Compressed byte array.</returns>
   Public Shared Function Zip(ByVal b As Byte()) As Byte()

     Dim memStreamTo As New MemoryStream '//Stream for the Uncompressed Stream
     Dim def As New ICSharpCode.SharpZipLib.Zip.Compression.Deflater(9) '//Setup the Deflater

     '//Setup the Compress Stream that wraps the Stream with the Deflater
     Dim defStream As New ICSharpCode.SharpZipLib.Zip.Compression.Streams.DeflaterOutputStream(memStreamTo, def)

     Try
       With defStream
         '//Put the Bytes of the Uncompressed Stream into the Compressed Stream
         .Write(b, 0, b.Length)
         .Finish()
         .Flush()
       End With

       '//Set the return value to the Compressed Stream
       Return memStreamTo.ToArray()
     Finally
       '//Close the Stream
       defStream.Close()
       '//Close the Memory Stream
       memStreamTo.Close()
     End Try
   End Function

	''' <summary>
	''' Uncompress the given byte array and return the uncompressed object.
	''' </summary>
	''' <param name="b">Compressed byte array to be uncompressed.</param>
	''' <returns>Uncompressed Object.</returns>
   Public Shared Function UnZip(ByVal b As Byte()) As Object

     '//Setup the Memory Stream using the Zipped Data
     Dim memStreamFrom As New MemoryStream(b)

     '//Setup the Inflater Stream (UnZips the Data)
     Dim inf As New ICSharpCode.SharpZipLib.Zip.Compression.Inflater(False)
     Dim infStream As New ICSharpCode.SharpZipLib.Zip.Compression.Streams.InflaterInputStream(memStreamFrom, inf)

     Try
       With infStream
         '//Force a flush on the Stream
         .Flush()

         '//Read in the Unzipped Data from the Inflater Stream; only a data set's own types are read
         Dim bf As New BinaryFormatter With {.Binder = New DataSetBinder}

         '//Return the Unzipped Data
         Return bf.Deserialize(infStream)
       End With
     Finally
       '//Close the Stream
       infStream.Close()
       '//Close the Memory Stream
       memStreamFrom.Close()
     End Try
   End Function

	''' <summary>
	''' Unzip the given byte array to a file and return the file path.
	''' </summary>
	''' <param name="b">Byte array to be unzipped.</param>
	''' <returns>File path containing the unzipped data.</returns>
	Public Shared Function UnZipToFile(ByVal b As Byte()) As String

		Dim files As String

		'//Setup the Memory Stream using the Zipped Data
		Dim memStreamFrom As New MemoryStream(b)

		Dim file As FileStream = Nothing

		'//Setup the Inflater Stream (UnZips the Data)
		Dim inf As New ICSharpCode.SharpZipLib.Zip.Compression.Inflater(False)
		Dim infStream As New ICSharpCode.SharpZipLib.Zip.Compression.Streams.InflaterInputStream(memStreamFrom, inf)

		Try
			With infStream
				Dim data(4096) As Byte
				Dim total As Int32

				'//Force a flush on the Stream
				.Flush()

				'//Read in the Unzipped Data from the Inflater Stream
				total = 0

				files = Path.GetTempFileName
				file = New FileStream(files, FileMode.Open)

				total = .Read(data, 0, 4096)
				While (total > 0)
					file.Write(data, 0, total)
					total = .Read(data, 0, 4096)
				End While
			End With
		Finally
			If (Not infStream Is Nothing) Then
				infStream.Close()
				infStream.Dispose()
			End If
			If (Not file Is Nothing) Then
				file.Close()
				file.Dispose()
			End If
			file = Nothing
			If (Not memStreamFrom Is Nothing) Then
				memStreamFrom.Close()
				memStreamFrom.Dispose()
			End If
		End Try

		Return files
	End Function

	''' <summary>
	''' Serialize the given serializable object.
	''' </summary>
	''' <param name="o">ISerializable object to be serialized.</param>
	''' <returns>byte array containing the serialized object.</returns>
	Public Shared Function SerializeObject(ByVal o As ISerializable) As Byte()
		'//Initialize the Stream to be Zipped and Unzipped
		Dim memStream As New System.IO.MemoryStream '//Stream for Uncompressed Stream

		'//Setup the Format to be Serialized
		Dim frm As New BinaryFormatter

		'//Serialize the Object to be Compressed into the Stream
		'//That was passed in
		frm.Serialize(memStream, o)

		'//Cast the Stream to a Byte Array
		Return memStream.ToArray()
	End Function

	''' <summary>
	''' Uncompress the given byte array into a temporary file and return
	''' the path of the file that contains the uncompressed data.
	''' </summary>
	''' <param name="b">Byte array to be unzipped.</param>
	''' <returns>File path containing the unzipped data.</returns>
	Public Shared Function UncompressToFile(ByVal b As Byte()) As String
		Dim path As String = String.Empty

		path = UnZipToFile(b)

		Return path
	End Function

	''' <summary>
	''' Decompresses a Dataset to assist with transferring larger datasets
	''' over the Internet.
	''' </summary>
	''' <param name="b">Compressed dataset</param>
	''' <returns>Decompressed dataset</returns>
	Public Shared Function UncompressDataset(ByVal b As Byte()) As DataSet
		Dim ds As DataSet = Nothing

		ds = UnZip(b)

		Return ds
	End Function

	''' <summary>
	''' Compresses a Dataset to assist with transferring larger
	''' datasets over the Internet.
	''' </summary>
	''' <param name="ds">Decompressed dataset</param>
	''' <returns>Compressed dataset</returns>
	Public Shared Function CompressDataset(ByVal ds As DataSet) As Byte()
		Dim b As Byte() = Nothing

		b = Zip(ds)

		Return b
	End Function




	Public Shared Function ZipData(ByVal Data As String) As String

		Using oMS As New MemoryStream

			Using oPackage As Package = Package.Open(oMS, FileMode.Create)
				Dim oDataPart As PackagePart = oPackage.CreatePart(PackUriHelper.CreatePartUri(New Uri(".\Data.txt", UriKind.Relative)), String.Empty, CompressionOption.Maximum)

				Using oStream As Stream = oDataPart.GetStream()

					Using oWriter As New StreamWriter(oStream)

						oWriter.Write(Data)
						oWriter.Flush()

					End Using

				End Using

				oPackage.Close()

			End Using

			Return Convert.ToBase64String(oMS.ToArray)

		End Using

	End Function

	Public Shared Function UnzipData(ByVal Data As String) As String
		Dim sData As String = String.Empty

		Using oMS As New MemoryStream(Convert.FromBase64String(Data))

			oMS.Position = 0

			Using oPackage As Package = Package.Open(oMS, FileMode.Open)

				Dim oParts As PackagePartCollection = oPackage.GetParts

				If Not oParts Is Nothing AndAlso oParts.Count = 1 Then

					Using oReader As New StreamReader(oParts(0).GetStream())
						Return oReader.ReadToEnd
					End Using
				End If

				oPackage.Close()

			End Using

			oMS.Close()
		End Using

		Return sData
	End Function
End Class


''' <summary>
''' Lets a BinaryFormatter read only the types a DataSet is made of: those of System.Data, and the
''' value and collection types of mscorlib's System and System.Collections namespaces that it
''' stores. Any other type in the data is refused.
''' </summary>
Friend NotInheritable Class DataSetBinder
	Inherits SerializationBinder

	Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
		Dim sAssembly As String = New Reflection.AssemblyName(assemblyName).Name
		Dim sNamespace As String = typeName.Substring(0, Math.Max(typeName.LastIndexOf("."c), 0))
		If sAssembly = "System.Data" OrElse (sAssembly = "mscorlib" AndAlso (sNamespace = "System" OrElse sNamespace = "System.Collections")) Then
			Return Type.GetType(typeName & ", " & assemblyName, True)
		End If
		Throw New SerializationException("The data holds a type that a data set does not: " & typeName)
	End Function
End Class
