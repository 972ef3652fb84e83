Namespace Controls
	' <summary>
	' This classes makes up for the lack of Keyed ImageList Images in the .Net framework
	' </summary>
	' <remarks>
	' The methods heading up ImageIndex mimic the behavior of the ImageList's Image
	' Collection a click more functionality-rich.
	' </remarks>
	Public Class KeyedImageList
		' List to information should be pulled from
		Private mImageList As ImageList
		' The Keys collection is not a standard ImageList collection.  It takes the
		' first element of the ImageList and adds an entry to the Keys collection.
		' Note that each key in this collection refers to the first element who's
		' value doesn't match the Key being added.
		Private msKeys As ArrayList = New ArrayList()

		' <summary>
		' Constructor should take in only an ImageList to make life simple
		' </summary>
		' <remarks>
		' ImageList must use <code>theImageList</code>.Images object to ensure
		' image ordering consistency with this class.
		' </remarks>
		' <param name="ImageList">The ImageList that will be referenced and
		' populated by this class.</param>
		Public Sub New(ByVal ImageList As ImageList)
			' The supplied list is cleared, so images added to it beforehand are lost.
			mImageList = ImageList

			mImageList.Images.Clear()

			' Initialize this ImageList with a blank first entry
			AddImage(New Bitmap(ImageList.ImageSize.Width, ImageList.ImageSize.Height), "")
		End Sub

		' <summary>
		' Add to both the ImageList and the Keys Collection
		' </summary>
		' <param name="Image">The image selected</param>
		' <param name="Key">The key that matches this image</param>
		Public Sub AddImage(ByVal Image As Image, ByVal Key As String)

			Dim bHasKey As Boolean
			Dim sk As String
			' Only add if KEY not allready used
			For Each sk In msKeys
				' Keys are compared case-sensitively. A duplicate key is ignored and the first
				' image stays.
				If sk.Equals(Key) Then
					bHasKey = True
					Exit For
				End If
			Next

			If Not bHasKey Then
				' Add to ImageList and Keys collection
				mImageList.Images.Add(Image)
				msKeys.Add(Key)
			End If

		End Sub

		' <summary>
		' Remove from both the ImageList and the Keys collection
		' </summary>
		' <param name="Key">The key that needs to be removed</param>
		Public Sub RemoveImage(ByVal Key As String)

			Dim x As Integer
			Dim sk As String
			For Each sk In msKeys
				' Key positions match image indices. Removing one shifts every later index down by
				' one. Leaving the loop at once keeps the list from being enumerated after it
				' changes.
				If sk.Equals(Key) Then
					mImageList.Images.RemoveAt(x)
					msKeys.Remove(sk)
					Exit For
				End If
				x += 1
			Next

		End Sub

		' <summary>
		' Returns the ImageIndex that is used to populate the Key fromt the Keys collection
		' </summary>
		' <param name="Key">The key that matches this image</param>
		' <returns>The index that matches the Key</returns>
		Public Function ImageIndex(ByVal Key As String) As Integer

			' An unknown key falls through and returns 0, the blank image.
			Dim x As Integer
			Dim sk As String
			For Each sk In msKeys
				If sk.Equals(Key) Then
					Return x
				End If
				x += 1
			Next

		End Function
	End Class
End Namespace
