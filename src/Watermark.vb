Imports System.Windows
Imports System.Windows.Media

Public Class Watermark

    ''' <summary>
    ''' Text watermarks have no branch below and keep only the common defaults. Their Width, Height
    ''' and resize fields stay at zero or False.
    ''' </summary>
    Public Sub New(ByVal t As WatermarkType)
        Me.Type = t

        Me.FontFamily = "Arial"
        Me.FontSize = 7
        Me.IsRelative = True
        Me.FontBold = True
        Me.Shadow = True
        Me.TextColor = Colors.White
        Me.ShadowColor = Colors.Black
        Me.Transparency = 50
        Me.Position = WatermarkPosition.TopLeft
        Me.TextAlign = TextAlignment.Left
        Me.ShapeType = WatermarkShapeType.Rectangle
        Me.IsGradient = False
        Me.SolidColor = Colors.White
        Me.FirstColor = Colors.White
        Me.SecondColor = Colors.Black
        Me.GradientType = WatermarkFill.Vertical
        ' Used only by shapes with a configurable number of sides.
        Me.Sides = 3
        Me.IsEnabled = True
        Me.TextEffect = TextEffect.None
        Me.OutlineThickness = 4
        Me.OutlineColor = Colors.Black
        Me.UseTransParentColor = False

        Me.ShadowDirection = 315
        Me.ProportionalResize = 2

        ' The kind-specific defaults run after the common ones on purpose, so they can override
        ' them. A QR code is drawn black (TextColor) on white (ShadowColor), the other way round.
        If t = WatermarkType.Shape Then
            Me.Width = 200
            Me.Height = 200

        ElseIf t = WatermarkType.Image Then
            ' Image watermarks start at zero width and height, unlike shapes, which start at 200
            ' by 200.
            Me.Width = 0
            Me.Height = 0
            Me.ResizeByWidth = True
            Me.TransparentColor = Colors.White
            Me.AspectRatio = True

        ElseIf t = WatermarkType.QRCode Then
            ' ResizeWidth is read in pixels or as a percentage depending on ResizeFormat, so set
            ' both together.
            Me.ResizeWidth = 0.2
            Me.ResizeByWidth = True
            Me.ResizeFormat = ResizeType.Precentage
            Me.Text = ""
            Me.TextColor = Colors.Black
            Me.ShadowColor = Colors.White
        End If
    End Sub

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy. Every field here is a value type, an enum or a String,
    ''' so the copy can be changed without touching the original. A reference-type field added later
    ''' would be shared between both objects.
    ''' </summary>
    Public Shadows Function Clone() As Watermark
        'copy all watermark props to new object
        Return DirectCast(Me.MemberwiseClone(), Watermark)
    End Function

    Public Type As WatermarkType 'text,image,shape,etc..

    'image specific
    Public ImagePath As String
    Public TransparentColor As System.Windows.Media.Color 'transparent color for imagewatermark

    'text specific
    Public Text As String
    Public FontFamily As String 'arial,times new roman..
    Public FontSize As Integer 'in points
    Public FontBold As Boolean
    Public FontItalic As Boolean
    Public FontUnderline As Boolean
    Public FontStrikethrough As Boolean
    Public Shadow As Boolean 'shadow for text
    Public TextColor As System.Windows.Media.Color 'the text color
    Public ShadowColor As System.Windows.Media.Color

    'transparency
    Public Transparency As Integer 'where 0-100

    'rotation
    Public Rotation As Integer 'angle where -360 <= x <= 360

    'position
    Public Position As WatermarkPosition
    Public CustomPositionLeft As Integer 'for custom positioning <------
    Public CustomPositionTop As Integer 'for custom positioning <------

    'tiling
    Public HorizontalTiling As Boolean
    Public HorizontalSpacing As Integer
    Public VerticalTiling As Boolean
    Public VerticalSpacing As Integer

    'padding
    Public PaddingLeft As Integer
    Public PaddingTop As Integer
    Public PaddingRight As Integer
    Public PaddingBottom As Integer

    'label name
    Public LabelName As String
    Public SettingName As String

    'text alignment fix
    Public TextAlign As TextAlignment

    'shape
    Public ShapeType As WatermarkShapeType 'shape,rectangle,star,polygon,etc..
    Public Width As Double 'in pixels, also used for resize purposes
    Public Height As Double 'in pixels, also used for resize purposes
    Public Sides As Integer 'shape's sides

    'shape gradient
    Public IsGradient As Boolean 'whether shape is using gradient or solid color
    Public FirstColor As System.Windows.Media.Color 'gradient's starting color
    Public SecondColor As System.Windows.Media.Color 'gradient's ending color
    Public SolidColor As System.Windows.Media.Color 'solid color
    Public GradientType As WatermarkFill 'watermarkfill, diagonal, reversediagonal, radial, horizontal, etc...

    'stretching
    Public StretchTop As Boolean
    Public StretchLeft As Boolean
    Public StretchDown As Boolean
    Public StretchRight As Boolean

    'resize by
    Public ResizeFormat As ResizeType

    'resize percent
    Public ResizeHeight As Double 'in pixels when resizing by pixels, else percentage
    Public ResizeWidth As Double 'in pixels when resizing by pixels, else percentage
    Public AspectRatio As Boolean
    Public DontEnlargeSmallImage As Boolean

    'resize option
    Public ResizeImage As Boolean 'whether to resize at all or not <------

    'resizing
    Public IsTransparent As Boolean 'whether image background is transparent or not <------
    Public IsRelative As Boolean 'whether watermark resizes with the size of image <------
    Public ResizeByWidth As Boolean
    Public ResizeWidthByPercent As Boolean
    Public ResizeHeightByPercent As Boolean

    'enable/disable
    Public IsEnabled As Boolean

    'create black and white watermark
    Public CreateBW As Boolean

    'embossing watermark after applying the settings
    Public EmbossWatermark As Boolean

    Public TextEffect As TextEffect 'for text effects
    Public OutlineThickness As Integer 'outline thickness for outline effect text
    Public OutlineColor As System.Windows.Media.Color

    'transparent for image watermark
    Public UseTransParentColor As Boolean

    Public ShadowDirection As Integer
    Public LongerSide As Integer
    Public ProportionalResize As Integer
End Class
