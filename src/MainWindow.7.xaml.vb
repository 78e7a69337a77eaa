Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Public Function CheckToAddImage() As Boolean
        ' GAP: Main window: adding images, the image list and the preview
    End Function

    Private Sub btnAddFolder_Click(sender As Object, e As RoutedEventArgs) Handles btnAddFolder.Click, MenuItem9.Click
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub MainWindow_Drop(sender As Object, e As DragEventArgs) Handles Me.Drop
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub btnChkImages_Click(sender As Object, e As RoutedEventArgs) Handles btnChkImages.Click
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub mniSelectAllImages_Click(sender As Object, e As RoutedEventArgs) Handles mniSelectAllImages.Click
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Friend Sub MakeFilterImage()
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub FitScreen()
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub FullSize()
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub btnFitScreen_Click(sender As Object, e As RoutedEventArgs) Handles btnFitScreen.Click, mniFitScreen.Click
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub btnFullSize_Click(sender As Object, e As RoutedEventArgs) Handles btnFullSize.Click, mniActualSize.Click
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub btnZoomIn_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomIn.Click, mniZoomIn.Click
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub btnZoomOut_Click(sender As Object, e As RoutedEventArgs) Handles btnZoomOut.Click, mniZoomout.Click
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Function getImageFromControl(ByVal Control As FrameworkElement, ByVal Extension As String, ByVal Quality As Integer, ByVal FileName As String, ByVal Width As Integer, ByVal Height As Integer) As BitmapSource
        ' GAP: Main window: adding images, the image list and the preview
    End Function

    Private Sub mniAutoRotateImages_Checked(sender As Object, e As RoutedEventArgs) Handles mniAutoRotateImages.Checked
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

    Private Sub mniAutoRotateImages_Unchecked(sender As Object, e As RoutedEventArgs) Handles mniAutoRotateImages.Unchecked
        ' GAP: Main window: adding images, the image list and the preview
    End Sub

End Class
