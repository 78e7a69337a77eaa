Imports System.Drawing
Imports Xunit

Public Class FilterModuleTests

    ''' <summary>
    ''' Builds a 40×30 opaque picture with R = 200, B = 40 and G = (x*6) Mod 256. G runs from 0 to
    ''' 234 and never wraps, so the picture is not grey to begin with. The pixel at (20, 15) has G =
    ''' 120, which the Rounded test relies on.
    ''' </summary>
    Private Shared Function ColouredPicture() As Bitmap
        Dim bmp As New Bitmap(40, 30)
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                bmp.SetPixel(x, y, Color.FromArgb(255, 200, (x * 6) Mod 256, 40))
            Next
        Next
        Return bmp
    End Function

    <Fact>
    Public Sub GreyPresetGivesGreyPixels()
        ' ApplyFilter receives only the picture, so each test picks the filter by first setting
        ' the shared Main.SelectedFilter.
        Main.SelectedFilter = Filter.Paris
        Dim result As Bitmap = FilterModule.ApplyFilter(ColouredPicture())
        ' Both corners are checked as well as the centre, so greyness must hold at the edges too,
        ' not only in the middle.
        For Each p As Point In {New Point(0, 0), New Point(20, 15), New Point(39, 29)}
            Dim c As Color = result.GetPixel(p.X, p.Y)
            Assert.Equal(c.R, c.G)
            Assert.Equal(c.G, c.B)
        Next
    End Sub

    <Fact>
    Public Sub RoundedLeavesTransparentCornersAndKeepsTheMiddle()
        Main.SelectedFilter = Filter.Rounded
        Dim result As Bitmap = FilterModule.ApplyFilter(ColouredPicture())
        ' The two opposite corners must end fully transparent, while the centre must keep exactly
        ' its original colour (255, 200, 120, 40).
        Assert.Equal(0, result.GetPixel(0, 0).A)
        Assert.Equal(0, result.GetPixel(39, 29).A)
        Assert.Equal(Color.FromArgb(255, 200, 120, 40), result.GetPixel(20, 15))
    End Sub

    <Fact>
    Public Sub NoneReturnsThePictureUnchanged()
        Main.SelectedFilter = Filter.None
        Dim picture As Bitmap = ColouredPicture()
        ' Assert.Same requires the very same instance, so with no filter the picture must be
        ' passed back rather than copied.
        Assert.Same(picture, FilterModule.ApplyFilter(picture))
    End Sub
End Class
