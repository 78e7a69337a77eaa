Imports System.Windows

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click, mnuStartWatermarking.Click
        ' GAP: Start watermarking: output options, rendering and saving every checked image
    End Sub

End Class
