Imports System.Windows

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub btnSaveWatermark_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveWatermark.Click, MenuItem7.Click
        ' GAP: Watermark settings files: save, add saved, export, import, older version
    End Sub

    Private Sub mniAddSavedWatermark_Click(sender As Object, e As RoutedEventArgs) Handles mniAddSavedWatermark.Click, mniAddSaveWateMarks.Click
        ' GAP: Watermark settings files: save, add saved, export, import, older version
    End Sub

    Private Sub mnuExportSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuExportSettings.Click
        ' GAP: Watermark settings files: save, add saved, export, import, older version
    End Sub

    Private Sub mnuImportWatermarkSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuImportWatermarkSettings.Click
        ' GAP: Watermark settings files: save, add saved, export, import, older version
    End Sub

End Class
