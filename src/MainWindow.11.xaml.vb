Imports System.Windows

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub mniAddQRCode_Click(sender As Object, e As RoutedEventArgs) Handles mniAddQRCode.Click, mniAddQRCode2.Click
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

End Class
