''' <summary>
''' How FormatTagRational prints a packed rational.
''' </summary>
Public Enum FormatInstr
    NO_OP
    FRACTION
End Enum

''' <summary>
''' The EXIF Flash values that GetExifValueFromCode names.
''' </summary>
Public Enum BooleanFlashMode
    noFire = 0
    Fired = 1
    StrobeRetureNotDetected = 5
    StrobeRetureDetected = 7
    ComulsaryFlashFired = 9
    ComulsaryFlashFiredStrobeReturnNotDetected = 13
    ComulsaryFlashFiredStrobeReturnDetected = 15
    ComulsaryFlashNoFire = 16
End Enum

Public Enum WatermarkType
    Text
    Image
    Shape
    QRCode
End Enum

Public Enum WatermarkPosition
    TopLeft
    TopCenter
    TopRight
    MiddleLeft
    MiddleCenter
    MiddleRight
    BottomLeft
    BottomCenter
    BottomRight
    Custom
End Enum

Public Enum WatermarkShapeType
    Rectangle
    Ellipse
    Star
    Polygon
End Enum

Public Enum WatermarkFill
    Vertical
    Horizontal
    Diagonal
    ReverseDiagonal
    Radial
End Enum

Public Enum ResizeType
    Pixels
    Precentage
End Enum

Public Enum TextEffect
    None
    Outline
    Emboss
End Enum

''' <summary>
''' Photo filter presets applied by FilterModule.ApplyFilter; None leaves the picture as it is.
''' </summary>
Public Enum Filter
    None
    Paris
    Vintage
    Matrix
    Lumina
    Rome
    Delhi
    Bubblegum
    Rounded
    Earth
    OldTV
    Evening
    Haze
    KeyHole
End Enum

''' <summary>
''' Copyright data written into the metadata of the saved images.
''' </summary>
Public Class CopyRight
    Public Enabled As Boolean
    Public Author As String = ""
    Public Copyright As String = ""
    Public Title As String = ""
    Public Comment As String = ""
End Class

''' <summary>
''' Finds the InputImage entry of one source folder in InputImageList.
''' </summary>
Public Class InputImageFinder
    Public ImageDirectory As String

    Public Function Matches(ByVal img As InputImage) As Boolean
        Return img.ImageDirectory = ImageDirectory
    End Function
End Class
