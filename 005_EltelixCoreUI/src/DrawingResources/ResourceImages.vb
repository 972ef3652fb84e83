' Loads images by string key from an embedded resource set, from a resource name mapping, or from
' a file path, and caches each result, misses included, in a shared table so every later lookup of
' that key returns the same object. Each distinct loaded image is also appended once to a shared
' ImageList, with its position recorded so callers can get an index. Keys joined by the overlay
' separator are resolved piece by piece and drawn onto a copy of the first piece. Both tables are
' guarded by SyncLock, with the key table locked before the index table.
Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Reflection
Imports System.Resources
Imports System.IO

Namespace DrawingResources
Public Class ResourceImages

    Public Const NOIMAGE As String = "NOIMAGE"
    Public Const OVERLAYIMAGE As String = "!OVERLAY!"
    Public Const NO_MANGLE_IMAGE As String = "NOMANGLE"
    Private Const MAPPING As String = "MAPPING"

    Private Shared mImageList As ImageList
    Private Shared mResx As ResourceSet
    ''' <summary>
    ''' Maps key to Image; Nothing is stored for keys that failed to load, so a failed lookup is not
    ''' retried.
    ''' </summary>
    Private Shared mImages As New Hashtable(100)
    ''' <summary>
    ''' Maps an Image reference to its position in BBImageList, so the same image object added under
    ''' several keys takes only one slot.
    ''' </summary>
    Private Shared mImageListImages As New Hashtable(100)
    Private Shared mResolvedMappings As New Hashtable(100)

    ''' <summary>
    ''' For example ("A", "B") gives "A!OVERLAY!B". A key that starts with the separator is not
    ''' treated as an overlay by GetImage, because it only looks for the separator past position 0.
    ''' </summary>
    Public Shared Function BuildOverlayImageKey(ByVal ParamArray ImageKeys() As String) As String
        Return String.Join(OVERLAYIMAGE, ImageKeys)
    End Function

    Public Shared Function AddImage(ByVal Img As Image, ByVal Key As String) As Integer
        Dim index As Integer = -1

        SyncLock mImages
            Dim oImg As Image
            Try
                oImg = CType(mImages(Key), Image)
            Catch
                oImg = Nothing
            End Try
            ' Adds the image when the key is new, or when the key holds a cached miss and a real
            ' image is supplied. A key that already has an image keeps it, and its existing index
            ' is returned.
            If Not mImages.ContainsKey(Key) OrElse (Img IsNot Nothing AndAlso oImg Is Nothing) Then
                If mImages.ContainsKey(Key) Then
                    mImages.Remove(Key)
                End If
                mImages.Add(Key, Img)
                If Img IsNot Nothing Then
                    Call DrawHelpers.MakeImageTransparent(Img)
                    SyncLock mImageListImages
                        If Not mImageListImages.ContainsKey(Img) Then
                            BBImageList.Images.Add(Img)
                            index = BBImageList.Images.Count - 1
                            mImageListImages.Add(Img, index)
                        Else
                            index = CType(mImageListImages.Item(Img), Integer)
                        End If
                    End SyncLock
                End If
            Else
                ' A key cached as a miss while Img is Nothing ends here and yields -1.
                index = GetImageListIndex(Key)
            End If
        End SyncLock

        Return index
    End Function

    ''' <summary>
    ''' Goes through GetImage, so an unloaded key is loaded and registered first.
    ''' </summary>
    Public Shared Function GetImageListIndex(ByVal Key As String) As Integer
        Return GetImageListIndex(GetImage(Key, False))
    End Function

    Public Shared Function GetImageListIndex(ByVal img As Image) As Integer
        If img IsNot Nothing Then
            If mImageListImages.ContainsKey(img) Then
                Return CType(mImageListImages.Item(img), Integer)
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    Public Shared ReadOnly Property BBImageList() As ImageList
        Get
            ' Created lazily without a lock, unlike the two tables.
            If mImageList Is Nothing Then
                mImageList = New ImageList()
            End If
            Return mImageList
        End Get
    End Property

    Public Shared Function GetFirstExistingImage(ByVal ParamArray PossibleKeys() As String) As Image
        If PossibleKeys IsNot Nothing AndAlso PossibleKeys.Length > 0 Then
            Dim img As Image
            For Each key As String In PossibleKeys
                If key IsNot Nothing AndAlso key.Length > 0 Then
                    ' NOIMAGE ends the search with Nothing, even if later keys would load.
                    If NOIMAGE.Equals(key) Then
                        Return Nothing
                    End If
                    img = ResourceImages.GetImage(key, False)
                End If
                If img IsNot Nothing Then
                    Return img
                End If
            Next
        End If
        Return Nothing
    End Function

    Public Shared Function GetFirstExistingImageKey(ByVal ParamArray PossibleKeys() As String) As String
        If PossibleKeys IsNot Nothing AndAlso PossibleKeys.Length > 0 Then
            Dim img As Image
            For Each key As String In PossibleKeys
                ' Unlike GetFirstExistingImage, NOIMAGE here is only skipped, and the search goes
                ' on to the next key.
                If key IsNot Nothing AndAlso key.Length > 0 AndAlso key.ToString <> NOIMAGE Then
                    img = ResourceImages.GetImage(key.ToString, False)
                Else
                    img = Nothing
                End If
                If img IsNot Nothing Then
                    Return key
                End If
            Next
        End If
        Return Nothing
    End Function

    Public Shared Function getResObject(ByVal Key As String) As Object
        ' When loading fails, mResx stays Nothing, so the next call tries to load the resource set
        ' again.
        If mResx Is Nothing Then
            Try
                mResx = New ResourceSet(Assembly.GetExecutingAssembly().GetManifestResourceStream("Eltelix.CoreUI.BBResImages.resources"))
            Catch
                'VsuByPass (No error trap can exist at studio startup 
                Return Nothing
            End Try
        End If
        Return mResx.GetObject(Key)
    End Function

    Public Shared Function getResString(ByVal Key As String) As String
        If mResx Is Nothing Then
            Try
                mResx = New ResourceSet(Assembly.GetExecutingAssembly().GetManifestResourceStream("Eltelix.CoreUI.BBResImages.resources"))
            Catch
                'VsuByPass (No error trap can exist at studio startup 
                Return ""
            End Try
        End If
        Try
            ' Only an exception yields the empty string. The result then becomes the next key in
            ' GetImage, where an empty or Nothing key returns Nothing.
            Return mResx.GetString(Key)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Shared Function getResImage(ByVal Key As String) As Image
        Try

            ' A resource that is not an Image makes the cast throw, and that is reported as
            ' Nothing.
            Return CType(getResObject(Key), Image)


        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function GetImage(ByVal Key As String, Optional ByVal bNoMangle As Boolean = False) As Image
        Dim img As Image
        If Len(Key) <= 0 OrElse Key = NOIMAGE Then
            Return Nothing
        End If
        SyncLock mImages
            If mImages.ContainsKey(Key) Then
                Return CType(mImages(Key), Image)
            End If
            ' The check is > 0, so the separator must follow a non-empty first key.
            If Key.IndexOf(OVERLAYIMAGE) > 0 Then
                img = ProcessOverlay(Key)
            Else
                bNoMangle = bNoMangle OrElse Key.IndexOf(NO_MANGLE_IMAGE) > -1

                'first check default resources...
                img = getResImage(Key)

                ' When the key is not in the resources and does not itself start with MAPPING, the
                ' string resource "MAPPING" & Key names another key, which is resolved
                ' recursively. The monitor is reentrant, so the nested SyncLock is allowed.
                If img Is Nothing AndAlso Key.IndexOf(MAPPING) <> 0 Then
                    img = GetImage(getResString(MAPPING & Key), bNoMangle)
                ElseIf Not bNoMangle AndAlso img IsNot Nothing Then
                    Call DrawHelpers.MakeImageTransparent(img)
                End If

                If img Is Nothing Then
                    Try
                        If System.IO.File.Exists(Key) Then
                            img = Image.FromFile(Key)
                            If img IsNot Nothing Then
                                ' Files with ".PNG" in the name after the first character skip the
                                ' transparency step.
                                bNoMangle = bNoMangle OrElse Key.ToUpper.IndexOf(".PNG") > 0
                                If Not bNoMangle Then
                                    Call DrawHelpers.MakeImageTransparent(img)
                                End If
                            End If
                        End If
                    Catch
                        img = Nothing
                    End Try
                End If
            End If
            ' The result is cached even when it is Nothing, which makes later misses cheap.
            mImages.Add(Key, img)
        End SyncLock
        If img IsNot Nothing Then
            SyncLock mImageListImages
                If Not mImageListImages.ContainsKey(img) Then
                    BBImageList.Images.Add(img)
                    mImageListImages.Add(img, BBImageList.Images.Count - 1)
                End If
            End SyncLock
        End If
        Return img
    End Function

    Private Shared Function ProcessOverlay(ByVal OverlayKey As String) As Image
        ' Splits at the first separator only. In "A!OVERLAY!B!OVERLAY!C", background "A" gets the
        ' composite of "B" and "C", built through the recursive GetImage call.
        Dim loc As Integer = OverlayKey.IndexOf(OVERLAYIMAGE)
        Dim BackgroundKey As String = OverlayKey.Substring(0, loc)
        OverlayKey = OverlayKey.Substring(loc + OVERLAYIMAGE.Length)
        Dim backgroundImg As Image = ResourceImages.GetImage(BackgroundKey, False)
        Dim overlayImg As Image = ResourceImages.GetImage(OverlayKey, False)
        If backgroundImg IsNot Nothing And overlayImg IsNot Nothing Then
            ' Draws on a clone so the cached background image stays unchanged.
            Dim overlayedImage As Image = CType(backgroundImg.Clone, Image)
            Dim graphic As Graphics = Graphics.FromImage(overlayedImage)
            ' Each axis is placed at DrawHelpers.MidPt of 0 and the size difference between the
            ' background and the overlay.
            graphic.DrawImage(overlayImg, New RectangleF(DrawHelpers.MidPt(0, backgroundImg.Width - overlayImg.Width), DrawHelpers.MidPt(0, backgroundImg.Height - overlayImg.Height), overlayImg.Width, overlayImg.Height))
            graphic.Dispose()
            Return overlayedImage
        Else
            ' A missing overlay yields the background alone. A missing background yields Nothing.
            Return backgroundImg
        End If
    End Function

End Class
End Namespace
