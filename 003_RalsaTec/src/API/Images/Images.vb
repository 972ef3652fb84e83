Namespace API.Images

    ''' <summary>
    ''' Keep ThumbSize within the documented range of 20 to 300 pixels when calling the thumbnail
    ''' overload.
    ''' </summary>
    Public MustInherit Class Images


        ''' <summary>
        ''' Gets the URL for the original uploaded image.
        ''' </summary>
        ''' <param name="ImageId">Id of the Image in dnn_eltelix_images</param>
        ''' <returns>String</returns>
        Public MustOverride Function GetImageURL(ByVal ImageId As Integer) As String

        ''' <summary>
        ''' Gets an appropriate URL for a thumbnail of the image.
        ''' </summary>
        ''' <param name="ThumbSize">Thumb size in pixels. Should be between 20 and 300. </param>
        ''' <returns>String</returns>
        Public MustOverride Function GetImageURL(ByVal ImageId As Integer, ByVal ThumbSize As Integer) As String

        Public MustOverride Function UserImageCount(ByVal ownerId As Integer) As Integer

    End Class

End Namespace
