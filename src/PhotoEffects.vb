''' <summary>
''' Holds per-side border thickness and color, shadow settings and three flags as public fields that
''' callers read and write directly; the class has no behaviour beyond setting defaults.
''' </summary>
Public Class PhotoEffects
    Public TopBorderThickness, LeftBorderThickness, RightBorderThickness, BottomBorderThickness As Integer
    Public TopBorderColor, LeftBorderColor, RightBorderColor, BottomBorderColor As System.Windows.Media.Color
    Public ShadowColor As System.Windows.Media.Color
    Public ShadowSpread, ShadowDirection, ShadowSize As Integer
    Public SameBorder As Boolean
    Public ApplyWatermarkOnBorder As Boolean
    Public EnableShadow As Boolean

    ''' <summary>
    ''' Defaults give no border, since every thickness is zero, black for every color, and a shadow
    ''' that is enabled but has zero size, spread and direction.
    ''' </summary>
    Public Sub New()
        Me.TopBorderColor = System.Windows.Media.Colors.Black
        Me.LeftBorderColor = System.Windows.Media.Colors.Black
        Me.RightBorderColor = System.Windows.Media.Colors.Black
        Me.BottomBorderColor = System.Windows.Media.Colors.Black

        Me.TopBorderThickness = 0
        Me.LeftBorderThickness = 0
        Me.RightBorderThickness = 0
        Me.BottomBorderThickness = 0

        Me.ApplyWatermarkOnBorder = False
        Me.SameBorder = True

        Me.ShadowColor = System.Windows.Media.Colors.Black
        Me.ShadowDirection = 0
        Me.ShadowSpread = 0
        Me.ShadowSize = 0
        Me.EnableShadow = True
    End Sub

End Class
