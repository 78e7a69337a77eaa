' Runs the bitmap through a fixed chain of FilterEffects and AForge.Imaging steps, chosen by
' Main.SelectedFilter. Each step takes the previous step's output and reassigns bmp, so the order
' of steps inside a case shapes the final look. Sizes that depend on the image are computed from
' the bitmap width before the case is chosen.
Imports System.Drawing
Imports FilterEffects
Imports AForge.Imaging
Imports AForge.Imaging.Filters

Module FilterModule

    Public Function ApplyFilter(ByVal bmp As Bitmap) As Bitmap
        ' This is 2.5 % of the width, rounded to even, with a floor of 10. An 800-pixel width
        ' gives 20, a 500-pixel width gives 12.5, which rounds to 12, and a 200-pixel width gives
        ' 5, which is raised to 10.
        Dim roundCornerRadius As Integer = Math.Max(Convert.ToInt32(Math.Round(bmp.Width * 2.5 / 100, 0)), 10) 'set roundcorner radius
        ' This is 1 % of the width by integer division, with a floor of 10. A 1500-pixel width
        ' gives 15, and a 640-pixel width gives 6, which is raised to 10.
        Dim frameWidth As Integer = Math.Max(bmp.Width * 1 \ 100, 10)
        ' A selection that matches no case skips every step, and the input bitmap is returned
        ' unchanged.
        Select Case Main.SelectedFilter
            Case Filter.Paris
                'Gray scale
                bmp = Effects.Grayscale(bmp)
            Case Filter.Vintage
                'Vintage
                bmp = Effects.Sepia(bmp)
                Dim contrastFilter As New ContrastCorrection(10)
                ' apply the filter
                bmp = contrastFilter.Apply(bmp)
                contrastFilter = Nothing
            Case Filter.Matrix
                bmp = Effects.Sepia(bmp)

                Dim filter1 As New HueModifier(115)
                'apply huemodifier
                bmp = filter1.Apply(bmp)

                Dim filter2 As New ContrastCorrection(10)
                ' apply the filter
                bmp = filter2.Apply(bmp)
                filter1 = Nothing
                filter2 = Nothing

            Case Filter.Lumina
                Dim levelsFilter As New LevelsLinear
                ' LevelsLinear stretches input 0–191 onto the full output range, so midtones
                ' brighten and anything above 191 clips to 255. For example, 96 becomes about 128.
                levelsFilter.InRed = New AForge.IntRange(0, 191)
                levelsFilter.InGreen = New AForge.IntRange(0, 191)
                levelsFilter.InBlue = New AForge.IntRange(0, 191)
                bmp = levelsFilter.Apply(bmp)
                levelsFilter = Nothing
            Case Filter.Rome
                Dim contrastFilter As New ContrastCorrection(20)
                bmp = contrastFilter.Apply(bmp)
                contrastFilter = Nothing
                bmp = Effects.ColorVignette(bmp, System.Drawing.Color.White)
            Case Filter.Delhi
                Dim contrastFilter As New AForge.Imaging.Filters.ContrastCorrection(10)
                bmp = contrastFilter.Apply(bmp)
                contrastFilter = Nothing

                bmp = Effects.Saturation(bmp, 2)

                Dim filter1 As New LevelsLinear
                filter1.InRed = New AForge.IntRange(0, 191)
                ' Smaller upper bounds stretch a channel harder. Blue is boosted most and red
                ' least, so the image shifts toward blue: a value of 151 becomes 255 in blue but
                ' only about 202 in red.
                filter1.InGreen = New AForge.IntRange(0, 171)
                filter1.InBlue = New AForge.IntRange(0, 151)

                bmp = filter1.Apply(bmp)
                filter1 = Nothing

            Case Filter.Bubblegum
                'Creative - Bubblegum
                Dim filter1 As New LevelsLinear
                ' Green keeps its default full range, so only red and blue are stretched. A value
                ' of 143 in those channels reaches 255.
                filter1.InRed = New AForge.IntRange(0, 143)
                filter1.InBlue = New AForge.IntRange(0, 143)

                bmp = filter1.Apply(bmp)
                filter1 = Nothing
            Case Filter.Rounded
                'Creative - Rouded corner
                bmp = Effects.RoundCorners(bmp, roundCornerRadius, System.Drawing.Color.Transparent)
            Case Filter.Earth
                'Creative - Earth
                Dim filter1 As New LevelsLinear
                ' These are the same ranges as Delhi, but the grayscale step that follows removes
                ' the tint. Only the brightening carries through into the gray levels.
                filter1.InRed = New AForge.IntRange(0, 191)
                filter1.InGreen = New AForge.IntRange(0, 171)
                filter1.InBlue = New AForge.IntRange(0, 151)

                bmp = filter1.Apply(bmp)
                filter1 = Nothing
                bmp = Effects.Grayscale(bmp)
                bmp = Effects.Vignette(bmp)

            Case Filter.OldTV
                Dim filter1 As New LevelsLinear
                ' Halving the input range roughly doubles every channel. A value of 64 becomes
                ' about 128, and every value of 128 or more clips to 255.
                filter1.InRed = New AForge.IntRange(0, 127)
                filter1.InGreen = New AForge.IntRange(0, 127)
                filter1.InBlue = New AForge.IntRange(0, 127)
                bmp = filter1.Apply(bmp)
                filter1 = Nothing
                bmp = Effects.ColorVignette(bmp, System.Drawing.Color.Black)
                bmp = Effects.Grayscale(bmp)

            Case Filter.Evening
                'Creative - Evening
                Dim filter1 As New BrightnessCorrection(40)
                'apply brightness
                bmp = filter1.Apply(bmp)
                filter1 = Nothing

                ' The negative factor lowers contrast after the brightness boost, which softens
                ' the result.
                Dim filter2 As New ContrastCorrection(-20)
                bmp = filter2.Apply(bmp)
                filter2 = Nothing
            Case Filter.Haze
                bmp = Effects.ColorVignette(bmp, System.Drawing.Color.White)
            Case Filter.KeyHole
                bmp = Effects.ColorVignette(bmp, System.Drawing.Color.Black)
        End Select
        ' Cases that call an AForge Apply return a new bitmap rather than the argument.
        Return bmp
    End Function

End Module
