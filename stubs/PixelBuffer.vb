' Shared pixel helper for the imaging stand-ins in AForge.vb and FilterEffects.vb (not a stand-in itself).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace StubSupport

    ''' <summary>The pixels of a bitmap as 32bpp ARGB bytes in memory order B, G, R, A; Stride = Width * 4.</summary>
    Friend NotInheritable Class PixelBuffer
        Public ReadOnly Width As Integer
        Public ReadOnly Height As Integer
        Public ReadOnly Data As Byte()
        Private ReadOnly _dpiX As Single
        Private ReadOnly _dpiY As Single

        ''' <summary>Reads the pixels of source (any pixel format) through LockBits.</summary>
        Public Sub New(ByVal source As Bitmap)
            If source Is Nothing Then Throw New ArgumentNullException("source")
            Width = source.Width
            Height = source.Height
            _dpiX = source.HorizontalResolution
            _dpiY = source.VerticalResolution
            Data = New Byte(Width * Height * 4 - 1) {}
            If source.PixelFormat = PixelFormat.Format32bppArgb Then
                CopyOut(source)
            Else
                ' Convert to 32bpp ARGB first so every source format reads the same way.
                Using tmp As New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
                    Using g As Graphics = Graphics.FromImage(tmp)
                        g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                        g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                        g.DrawImage(source, New Rectangle(0, 0, Width, Height), 0, 0, Width, Height, GraphicsUnit.Pixel)
                    End Using
                    CopyOut(tmp)
                End Using
            End If
        End Sub

        Private Sub CopyOut(ByVal bmp As Bitmap)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            Try
                For y As Integer = 0 To Height - 1
                    Marshal.Copy(IntPtr.Add(bd.Scan0, y * bd.Stride), Data, y * Width * 4, Width * 4)
                Next
            Finally
                bmp.UnlockBits(bd)
            End Try
        End Sub

        ''' <summary>A new 32bpp ARGB bitmap holding Data, with the source's resolution.</summary>
        Public Function ToBitmap() As Bitmap
            Dim bmp As New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
            If _dpiX > 0 AndAlso _dpiY > 0 Then bmp.SetResolution(_dpiX, _dpiY)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
            Try
                For y As Integer = 0 To Height - 1
                    Marshal.Copy(Data, y * Width * 4, IntPtr.Add(bd.Scan0, y * bd.Stride), Width * 4)
                Next
            Finally
                bmp.UnlockBits(bd)
            End Try
            Return bmp
        End Function

        Public Shared Function Clamp(ByVal v As Double) As Byte
            If v <= 0 Then Return 0
            If v >= 255 Then Return 255
            Return CByte(Math.Round(v))
        End Function

        ''' <summary>RGB (0..255) to hue (degrees 0..360), saturation and luminance (0..1).</summary>
        Public Shared Sub RgbToHsl(ByVal r As Integer, ByVal g As Integer, ByVal b As Integer, ByRef h As Double, ByRef s As Double, ByRef l As Double)
            Dim rf As Double = r / 255.0, gf As Double = g / 255.0, bf As Double = b / 255.0
            Dim mx As Double = Math.Max(rf, Math.Max(gf, bf))
            Dim mn As Double = Math.Min(rf, Math.Min(gf, bf))
            l = (mx + mn) / 2
            If mx = mn Then
                h = 0 : s = 0
                Return
            End If
            Dim d As Double = mx - mn
            s = If(l > 0.5, d / (2 - mx - mn), d / (mx + mn))
            If mx = rf Then
                h = (gf - bf) / d + If(gf < bf, 6, 0)
            ElseIf mx = gf Then
                h = (bf - rf) / d + 2
            Else
                h = (rf - gf) / d + 4
            End If
            h *= 60
        End Sub

        ''' <summary>Hue (degrees), saturation and luminance (0..1) to RGB bytes.</summary>
        Public Shared Sub HslToRgb(ByVal h As Double, ByVal s As Double, ByVal l As Double, ByRef r As Byte, ByRef g As Byte, ByRef b As Byte)
            If s <= 0 Then
                r = Clamp(l * 255) : g = r : b = r
                Return
            End If
            h = ((h Mod 360) + 360) Mod 360
            Dim q As Double = If(l < 0.5, l * (1 + s), l + s - l * s)
            Dim p As Double = 2 * l - q
            Dim hk As Double = h / 360
            r = Clamp(HueToChannel(p, q, hk + 1 / 3.0) * 255)
            g = Clamp(HueToChannel(p, q, hk) * 255)
            b = Clamp(HueToChannel(p, q, hk - 1 / 3.0) * 255)
        End Sub

        Private Shared Function HueToChannel(ByVal p As Double, ByVal q As Double, ByVal t As Double) As Double
            If t < 0 Then t += 1
            If t > 1 Then t -= 1
            If t < 1 / 6.0 Then Return p + (q - p) * 6 * t
            If t < 0.5 Then Return q
            If t < 2 / 3.0 Then Return p + (q - p) * (2 / 3.0 - t) * 6
            Return p
        End Function
    End Class

End Namespace
