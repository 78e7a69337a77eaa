' Adds a QR code watermark through the shared QR settings window, shown modally over this window,
' and reads the window's WQRMark back once it closes; the free edition's watermark limit is
' checked first.
Imports System.Windows

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub mniAddQRCode_Click(sender As Object, e As RoutedEventArgs) Handles mniAddQRCode.Click, mniAddQRCode2.Click
        Try
            If CheckToAddWatermark() Then
                Dim WQRMark As New Watermark(WatermarkType.QRCode)
                PreviewImage = imgPreview.Tag.ToString
                QRWindowSettings.Instance.WQRMark = WQRMark
                QRWindowSettings.Instance.LoadEXIFTags()
                QRWindowSettings.Instance.Owner = Me
                QRWindowSettings.Instance.ShowDialog()
                WQRMark = QRWindowSettings.Instance.WQRMark
                ' Drops the QR code again when OK added it with an empty text.
                RemoveEmptyWaterMarks(WQRMark)
            Else
                ' Reached only in the free edition, when two watermarks are already listed.
                ProFeatureLimitation(Phrases("196"))
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

End Class
