' Stand-in for the FilterEffects photo effects library that FilterModule calls (not available here).
Imports System.Drawing
Imports StubSupport

Namespace FilterEffects

    ''' <summary>Photo effects; each returns a new 32bpp ARGB bitmap of the same size and keeps alpha.</summary>
    Public Class Effects

        ''' <summary>Luminance grey (R = G = B).</summary>
        Public Shared Function Grayscale(ByVal bmp As Bitmap) As Bitmap
            Dim px As New PixelBuffer(bmp)
            Dim d As Byte() = px.Data
            For i As Integer = 0 To d.Length - 1 Step 4
                Dim y As Byte = PixelBuffer.Clamp(0.299 * d(i + 2) + 0.587 * d(i + 1) + 0.114 * d(i))
                d(i) = y : d(i + 1) = y : d(i + 2) = y
            Next
            Return px.ToBitmap()
        End Function

        ''' <summary>Warm brown tone.</summary>
        Public Shared Function Sepia(ByVal bmp As Bitmap) As Bitmap
            Dim px As New PixelBuffer(bmp)
            Dim d As Byte() = px.Data
            For i As Integer = 0 To d.Length - 1 Step 4
                Dim r As Integer = d(i + 2), g As Integer = d(i + 1), b As Integer = d(i)
                d(i + 2) = PixelBuffer.Clamp(0.393 * r + 0.769 * g + 0.189 * b)
                d(i + 1) = PixelBuffer.Clamp(0.349 * r + 0.686 * g + 0.168 * b)
                d(i) = PixelBuffer.Clamp(0.272 * r + 0.534 * g + 0.131 * b)
            Next
            Return px.ToBitmap()
        End Function

        ''' <summary>Multiplies each pixel's HSL saturation by factor (clipped at full saturation).</summary>
        Public Shared Function Saturation(ByVal bmp As Bitmap, ByVal factor As Double) As Bitmap
            Dim px As New PixelBuffer(bmp)
            Dim d As Byte() = px.Data
            Dim h As Double, s As Double, l As Double
            For i As Integer = 0 To d.Length - 1 Step 4
                PixelBuffer.RgbToHsl(d(i + 2), d(i + 1), d(i), h, s, l)
                PixelBuffer.HslToRgb(h, Math.Max(0, Math.Min(1, s * factor)), l, d(i + 2), d(i + 1), d(i))
            Next
            Return px.ToBitmap()
        End Function

        ''' <summary>Darkens toward the edges and corners.</summary>
        Public Shared Function Vignette(ByVal bmp As Bitmap) As Bitmap
            Return ColorVignette(bmp, Color.Black)
        End Function

        ''' <summary>Blends the edges and corners toward color (its alpha scales the blend).</summary>
        Public Shared Function ColorVignette(ByVal bmp As Bitmap, ByVal color As Color) As Bitmap
            Const Strength As Double = 0.85
            Dim px As New PixelBuffer(bmp)
            Dim d As Byte() = px.Data
            Dim w As Integer = px.Width, hgt As Integer = px.Height
            Dim cx As Double = w / 2.0, cy As Double = hgt / 2.0
            Dim colourWeight As Double = Strength * color.A / 255.0
            For y As Integer = 0 To hgt - 1
                Dim dy As Double = (y + 0.5 - cy) / cy
                For x As Integer = 0 To w - 1
                    Dim dx As Double = (x + 0.5 - cx) / cx
                    ' 0 at the centre, 1 at the corners.
                    Dim dist As Double = Math.Sqrt((dx * dx + dy * dy) / 2)
                    Dim t As Double = SmoothStep(0.4, 1.0, dist) * colourWeight
                    If t > 0 Then
                        Dim i As Integer = (y * w + x) * 4
                        d(i) = PixelBuffer.Clamp(d(i) * (1 - t) + color.B * t)
                        d(i + 1) = PixelBuffer.Clamp(d(i + 1) * (1 - t) + color.G * t)
                        d(i + 2) = PixelBuffer.Clamp(d(i + 2) * (1 - t) + color.R * t)
                    End If
                Next
            Next
            Return px.ToBitmap()
        End Function

        ''' <summary>Paints the corners outside a rounded rectangle of the given radius with color
        ''' (fully transparent for a colour with alpha 0), smoothing the curve over one pixel.</summary>
        Public Shared Function RoundCorners(ByVal bmp As Bitmap, ByVal radius As Integer, ByVal color As Color) As Bitmap
            Dim px As New PixelBuffer(bmp)
            Dim d As Byte() = px.Data
            Dim w As Integer = px.Width, hgt As Integer = px.Height
            Dim r As Integer = Math.Max(0, Math.Min(radius, Math.Min(w, hgt) \ 2))
            If r = 0 Then Return px.ToBitmap()
            For y As Integer = 0 To hgt - 1
                ' Only the top and bottom bands of height r hold corners.
                If y >= r AndAlso y < hgt - r Then Continue For
                Dim cy As Double = If(y < r, r, hgt - r)
                For x As Integer = 0 To w - 1
                    If x >= r AndAlso x < w - r Then Continue For
                    Dim cx As Double = If(x < r, r, w - r)
                    Dim ddx As Double = x + 0.5 - cx, ddy As Double = y + 0.5 - cy
                    Dim dist As Double = Math.Sqrt(ddx * ddx + ddy * ddy)
                    ' Share of the pixel inside the rounded rectangle.
                    Dim inside As Double = Math.Max(0, Math.Min(1, r - dist + 0.5))
                    If inside >= 1 Then Continue For
                    Dim i As Integer = (y * w + x) * 4
                    If color.A = 0 Then
                        If inside <= 0 Then
                            d(i) = 0 : d(i + 1) = 0 : d(i + 2) = 0 : d(i + 3) = 0
                        Else
                            d(i + 3) = PixelBuffer.Clamp(d(i + 3) * inside)
                        End If
                    Else
                        Dim o As Double = 1 - inside
                        d(i) = PixelBuffer.Clamp(d(i) * inside + color.B * o)
                        d(i + 1) = PixelBuffer.Clamp(d(i + 1) * inside + color.G * o)
                        d(i + 2) = PixelBuffer.Clamp(d(i + 2) * inside + color.R * o)
                        d(i + 3) = PixelBuffer.Clamp(d(i + 3) * inside + color.A * o)
                    End If
                Next
            Next
            Return px.ToBitmap()
        End Function

        Private Shared Function SmoothStep(ByVal edge0 As Double, ByVal edge1 As Double, ByVal v As Double) As Double
            Dim t As Double = Math.Max(0, Math.Min(1, (v - edge0) / (edge1 - edge0)))
            Return t * t * (3 - 2 * t)
        End Function

    End Class

End Namespace
