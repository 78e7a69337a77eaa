' Stand-in for the AForge.NET imaging filters that FilterModule calls (AForge is not served here).
Imports System.Drawing
Imports StubSupport

Namespace AForge

    ''' <summary>An inclusive range of integers.</summary>
    Public Structure IntRange
        Public Property Min As Integer
        Public Property Max As Integer

        Public Sub New(ByVal min As Integer, ByVal max As Integer)
            Me.Min = min
            Me.Max = max
        End Sub
    End Structure

End Namespace

Namespace AForge.Imaging.Filters

    ''' <summary>Applies a lookup table per colour channel (index 0 = blue, 1 = green, 2 = red); alpha is kept.</summary>
    Friend Module ChannelTables
        ''' <summary>
        ''' Whatever the source's pixel format, this returns a 32bpp ARGB bitmap, because
        ''' PixelBuffer converts to that format on reading. AForge's filters instead keep the
        ''' source's pixel format and reject formats they do not support.
        ''' </summary>
        Public Function ApplyTables(ByVal image As Bitmap, ByVal red As Byte(), ByVal green As Byte(), ByVal blue As Byte()) As Bitmap
            Dim px As New PixelBuffer(image)
            Dim d As Byte() = px.Data
            For i As Integer = 0 To d.Length - 1 Step 4
                d(i) = blue(d(i))
                d(i + 1) = green(d(i + 1))
                d(i + 2) = red(d(i + 2))
            Next
            Return px.ToBitmap()
        End Function
    End Module

    ''' <summary>Raises (positive factor) or lowers (negative factor) contrast around mid-grey.</summary>
    Public Class ContrastCorrection
        Public Property Factor As Integer

        Public Sub New(ByVal factor As Integer)
            Me.Factor = factor
        End Sub

        Public Function Apply(ByVal image As Bitmap) As Bitmap
            Dim f As Integer = Math.Max(-100, Factor)
            Dim k As Double = ((100 + f) / 100.0) ^ 2
            Dim table(255) As Byte
            For c As Integer = 0 To 255
                table(c) = PixelBuffer.Clamp(((c / 255.0 - 0.5) * k + 0.5) * 255)
            Next
            Return ApplyTables(image, table, table, table)
        End Function
    End Class

    ''' <summary>Sets every pixel's hue to Hue degrees, keeping saturation and luminance.</summary>
    Public Class HueModifier
        Public Property Hue As Integer

        Public Sub New(ByVal hue As Integer)
            Me.Hue = hue
        End Sub

        ''' <summary>
        ''' Hue is used as given, and HslToRgb wraps it modulo 360, so 400 acts as 40. AForge's
        ''' HueModifier clamps Hue to 0..359, so there 400 would act as 359.
        ''' </summary>
        Public Function Apply(ByVal image As Bitmap) As Bitmap
            Dim px As New PixelBuffer(image)
            Dim d As Byte() = px.Data
            Dim h As Double, s As Double, l As Double
            For i As Integer = 0 To d.Length - 1 Step 4
                PixelBuffer.RgbToHsl(d(i + 2), d(i + 1), d(i), h, s, l)
                PixelBuffer.HslToRgb(Hue, s, l, d(i + 2), d(i + 1), d(i))
            Next
            Return px.ToBitmap()
        End Function
    End Class

    ''' <summary>Maps each channel's input range linearly onto 0..255, clipping outside it.</summary>
    Public Class LevelsLinear
        Public Property InRed As New IntRange(0, 255)
        Public Property InGreen As New IntRange(0, 255)
        Public Property InBlue As New IntRange(0, 255)

        Public Function Apply(ByVal image As Bitmap) As Bitmap
            Return ApplyTables(image, MakeTable(InRed), MakeTable(InGreen), MakeTable(InBlue))
        End Function

        Private Shared Function MakeTable(ByVal range As IntRange) As Byte()
            Dim table(255) As Byte
            For c As Integer = 0 To 255
                If c <= range.Min Then
                    table(c) = 0
                ElseIf c >= range.Max Then
                    table(c) = 255
                Else
                    table(c) = PixelBuffer.Clamp((c - range.Min) * 255.0 / (range.Max - range.Min))
                End If
            Next
            Return table
        End Function
    End Class

    ''' <summary>Adds AdjustValue to each colour channel, clipping to 0..255.</summary>
    Public Class BrightnessCorrection
        Public Property AdjustValue As Integer

        Public Sub New(ByVal adjust As Integer)
            AdjustValue = adjust
        End Sub

        Public Function Apply(ByVal image As Bitmap) As Bitmap
            Dim table(255) As Byte
            For c As Integer = 0 To 255
                table(c) = PixelBuffer.Clamp(c + AdjustValue)
            Next
            Return ApplyTables(image, table, table, table)
        End Function
    End Class

End Namespace
