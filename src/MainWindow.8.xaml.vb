Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Friend Sub AddWaterMarkItem(ByVal WMark As Watermark, ByVal IsNew As Boolean)
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

    Private Function FindLabel(ByVal Name As String) As Label
        ' GAP: Watermarks on the preview and the watermark list
    End Function

    Friend Sub RefreshWatermarks()
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

    Private Function CheckToAddWatermark() As Boolean
        ' GAP: Watermarks on the preview and the watermark list
    End Function

    Private Sub lvWatermarks_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lvWatermarks.MouseDoubleClick
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

    Private Sub lvWatermarks_KeyDown(sender As Object, e As KeyEventArgs) Handles lvWatermarks.KeyDown
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

    Private Sub btnMoveUp_Click(sender As Object, e As RoutedEventArgs) Handles btnMoveUp.Click, MenuItem4.Click
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

    Private Sub btnMoveDown_Click(sender As Object, e As RoutedEventArgs) Handles btnMoveDown.Click, MenuItem8.Click
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnDelete.Click
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

    Private Sub RemoveSelectedWatermark()
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

    Private Sub RemoveAllWateMarks()
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

    Private Sub RemoveWaterMark(ByVal WMark As Watermark)
        ' GAP: Watermarks on the preview and the watermark list
    End Sub

End Class
