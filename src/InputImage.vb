''' <summary>
''' This class will be used when more than one images is dragged and dropped at uMark application window.
''' </summary>
''' <remarks>
''' This class defines input values details for each input images. When a set of images are dragged and dropped then the input details should be unique for each images.
''' </remarks>
Public Class InputImage
    ''' <summary>
    ''' Each dropped image keeps its own output and source folder in these fields.
    ''' </summary>
    Public OutputDirectory As String
    Public ImageDirectory As String
End Class
