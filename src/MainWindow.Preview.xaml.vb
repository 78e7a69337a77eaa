Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ' The extensions of the Add Images filter; Add Folder and Drop take only these files.
    Private Shared ReadOnly ImageExtensions As String() = {".jpg", ".jpeg", ".bmp", ".png", ".gif", ".tif", ".tiff"}

    ''' <summary>
    ''' False only when the free edition's list already holds its 50 images.
    ''' </summary>
    Public Function CheckToAddImage() As Boolean
        Return Not (Mode = "Free" AndAlso lstImages.Items.Count >= 50)
    End Function

    ''' <summary>
    ''' A folder adds every image file directly inside it; a file is added when its extension is
    ''' one of ImageExtensions.
    ''' </summary>
    Private Sub AddPathToList(ByVal ItemPath As String)
        If Directory.Exists(ItemPath) Then
            For Each FileName As String In Directory.GetFiles(ItemPath)
                AddPathToList(FileName)
            Next
        ElseIf Array.IndexOf(ImageExtensions, Path.GetExtension(ItemPath).ToLowerInvariant) >= 0 Then
            AddImageToList(ItemPath)
        End If
    End Sub

    Private Sub btnAddFolder_Click(sender As Object, e As RoutedEventArgs) Handles btnAddFolder.Click, mniAddFolder.Click
        Try
            ImageAmountMsg = False
            Dim fldDialog As New System.Windows.Forms.FolderBrowserDialog
            If fldDialog.ShowDialog() = Forms.DialogResult.OK Then
                AddPathToList(fldDialog.SelectedPath)
                If lstImages.HasItems And lstImages.SelectedIndex = -1 Then
                    lstImages.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub MainWindow_Drop(sender As Object, e As DragEventArgs) Handles Me.Drop
        Try
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                ImageAmountMsg = False
                For Each ItemPath As String In CType(e.Data.GetData(DataFormats.FileDrop), String())
                    AddPathToList(ItemPath)
                Next
                If lstImages.HasItems And lstImages.SelectedIndex = -1 Then
                    lstImages.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnChkImages_Click(sender As Object, e As RoutedEventArgs) Handles btnChkImages.Click
        Try
            mnuChkImages.PlacementTarget = btnChkImages
            mnuChkImages.Placement = Primitives.PlacementMode.Top
            mnuChkImages.IsOpen = True
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub mniSelectAllImages_Click(sender As Object, e As RoutedEventArgs) Handles mniSelectAllImages.Click
        Try
            For i As Integer = 0 To lstImages.Items.Count - 1
                Dim sp As StackPanel = CType(lstImages.Items.Item(i).content, StackPanel)
                CType(sp.Children(0), CheckBox).IsChecked = True
            Next
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the image named by imgPreview.Tag at its own pixel size: turned by its EXIF
    ''' orientation when auto-rotate is on, with Main.SelectedFilter applied, then the borders and
    ''' the watermarks follow. Nothing happens while no image is on show.
    ''' </summary>
    Friend Sub MakeFilterImage()
        If imgPreview.Tag Is Nothing Then Exit Sub
        Dim bmp As System.Drawing.Bitmap
        ' The copy is made inside Using so the file is not kept locked.
        Using img As System.Drawing.Image = System.Drawing.Image.FromFile(imgPreview.Tag.ToString)
            bmp = New System.Drawing.Bitmap(img)
            If mniAutoRotateImages.IsChecked AndAlso Array.IndexOf(img.PropertyIdList, &H112) >= 0 Then
                ' EXIF orientation 1 to 8, by index: 2 mirrored, 3 upside down, 4 flipped, 5 and 7
                ' mirrored on a diagonal, 6 turned left, 8 turned right.
                Dim Turns As System.Drawing.RotateFlipType() = {System.Drawing.RotateFlipType.RotateNoneFlipNone, System.Drawing.RotateFlipType.RotateNoneFlipNone,
                    System.Drawing.RotateFlipType.RotateNoneFlipX, System.Drawing.RotateFlipType.Rotate180FlipNone, System.Drawing.RotateFlipType.Rotate180FlipX,
                    System.Drawing.RotateFlipType.Rotate90FlipX, System.Drawing.RotateFlipType.Rotate90FlipNone, System.Drawing.RotateFlipType.Rotate270FlipX,
                    System.Drawing.RotateFlipType.Rotate270FlipNone}
                Dim ExifOrientation As Integer = BitConverter.ToUInt16(img.GetPropertyItem(&H112).Value, 0)
                If ExifOrientation > 1 AndAlso ExifOrientation < 9 Then bmp.RotateFlip(Turns(ExifOrientation))
            End If
        End Using
        ImageActualWidth = bmp.Width
        ImageActualHeight = bmp.Height

        Dim Filtered As System.Drawing.Bitmap = FilterModule.ApplyFilter(bmp)
        If Filtered IsNot bmp Then bmp.Dispose()
        ' The pixels are copied into a WPF bitmap at 96 dpi, so one pixel is one unit.
        Dim Data As System.Drawing.Imaging.BitmapData = Filtered.LockBits(New System.Drawing.Rectangle(0, 0, Filtered.Width, Filtered.Height),
            System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        imgPreview.Source = BitmapSource.Create(Filtered.Width, Filtered.Height, 96, 96, PixelFormats.Bgra32, Nothing, Data.Scan0, Data.Stride * Filtered.Height, Data.Stride)
        Filtered.UnlockBits(Data)
        Filtered.Dispose()
        imgPreview.Width = ImageActualWidth
        imgPreview.Height = ImageActualHeight

        AddEffects(PhotoEffect, False)
        RefreshWatermarks()
    End Sub

    ''' <summary>
    ''' Sizes Viewbox1 so the whole picture (CanvasOuter, borders included) fits the preview area
    ''' with room for the scroll bars, keeping its ratio.
    ''' </summary>
    Private Sub FitScreen()
        FitScreenMode = True
        If imgPreview.Source Is Nothing Then Exit Sub
        ' A new image may not be laid out yet; its natural size is needed here.
        CanvasOuter.UpdateLayout()
        Dim Scale As Double = Math.Min((ScrollViewer1.ActualWidth - SystemParameters.VerticalScrollBarWidth) / CanvasOuter.ActualWidth,
                                       (ScrollViewer1.ActualHeight - SystemParameters.HorizontalScrollBarHeight) / CanvasOuter.ActualHeight)
        Viewbox1.Stretch = Stretch.Uniform
        Viewbox1.Width = Math.Max(CanvasOuter.ActualWidth * Scale, 1)
        Viewbox1.Height = Math.Max(CanvasOuter.ActualHeight * Scale, 1)
    End Sub

    ''' <summary>
    ''' Viewbox1 takes the natural size of its content, so the picture shows at its own size.
    ''' </summary>
    Private Sub FullSize()
        Viewbox1.Stretch = Stretch.None
        Viewbox1.Width = Double.NaN
        Viewbox1.Height = Double.NaN
        FitScreenMode = False
    End Sub

    ''' <summary>
    ''' Viewbox1 always has its content's ratio, so scaling both sides scales the picture.
    ''' </summary>
    Private Sub ZoomPreview(ByVal Factor As Double)
        Viewbox1.Stretch = Stretch.Uniform
        Viewbox1.Width = Viewbox1.ActualWidth * Factor
        Viewbox1.Height = Viewbox1.ActualHeight * Factor
    End Sub

    Private Sub btnFitScreen_Click(sender As Object, e As RoutedEventArgs) Handles btnFitScreen.Click, mniFitScreen.Click
        Try
            FitScreen()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnFullSize_Click(sender As Object, e As RoutedEventArgs) Handles btnFullSize.Click, mniActualSize.Click
        Try
            FullSize()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnZoomIn_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomIn.Click, mniZoomIn.Click
        Try
            ZoomPreview(1.25)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnZoomOut_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomOut.Click, mniZoomout.Click
        Try
            ZoomPreview(1 / 1.25)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Renders Control at Width x Height pixels (96 dpi) and, when FileName isn't "", saves it with
    ''' the encoder of Extension (JPEG at Quality). The control itself is rendered, at one pixel per
    ''' unit: it must sit at 0,0 in its parent, and the zoom of Viewbox1 lies outside it.
    ''' </summary>
    Private Function getImageFromControl(ByVal Control As FrameworkElement, ByVal Extension As String, ByVal Quality As Integer, ByVal FileName As String, ByVal Width As Integer, ByVal Height As Integer) As BitmapSource
        Control.UpdateLayout()
        Dim rtb As New RenderTargetBitmap(Width, Height, 96, 96, PixelFormats.Pbgra32)
        rtb.Render(Control)

        If FileName <> "" Then
            Dim Encoder As BitmapEncoder
            Select Case Extension.ToLowerInvariant
                Case ".jpg", ".jpeg"
                    Dim Jpeg As New JpegBitmapEncoder
                    Jpeg.QualityLevel = Quality
                    Encoder = Jpeg
                Case ".png"
                    Encoder = New PngBitmapEncoder
                Case ".gif"
                    Encoder = New GifBitmapEncoder
                Case ".tif", ".tiff"
                    Encoder = New TiffBitmapEncoder
                Case Else
                    Encoder = New BmpBitmapEncoder
            End Select
            Encoder.Frames.Add(BitmapFrame.Create(rtb))
            Using fs As New FileStream(FileName, FileMode.Create)
                Encoder.Save(fs)
            End Using
        End If
        Return rtb
    End Function

    ''' <summary>
    ''' Stores AutoRotate as MainWindow_Initialized reads it and shows the image on show again.
    ''' Initialized sets IsChecked before any image is on show.
    ''' </summary>
    Private Sub SetAutoRotate(ByVal Value As String)
        SetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoRotate", Value)
        If imgPreview.Tag IsNot Nothing Then
            MakeFilterImage()
            ' A turn may swap the sides, so the view is sized again.
            If FitScreenMode Then FitScreen() Else FullSize()
        End If
    End Sub

    Private Sub mniAutoRotateImages_Checked(sender As Object, e As RoutedEventArgs) Handles mniAutoRotateImages.Checked
        Try
            SetAutoRotate("1")
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub mniAutoRotateImages_Unchecked(sender As Object, e As RoutedEventArgs) Handles mniAutoRotateImages.Unchecked
        Try
            SetAutoRotate("0")
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

End Class
