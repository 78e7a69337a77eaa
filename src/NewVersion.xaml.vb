Imports System.Windows

''' <summary>
''' Says that a newer version is out and opens the download page.
''' </summary>
Public Class NewVersion

    ''' <summary>
    ''' English is the window's built-in text; any other language replaces the message and both
    ''' button captions with phrases from General.Phrases.
    ''' </summary>
    Private Sub NewVersion_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        If General.Lang <> "en" Then
            txtMessage.Text = General.Phrases("394")
            btnDownload.Content = General.Phrases("395")
            btnClose.Content = General.Phrases("388")
        End If
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As RoutedEventArgs) Handles btnDownload.Click
        ' Opens the download page in the default browser through the shell, then closes this
        ' window.
        Process.Start("http://www.vendor.example/Downloads.aspx")
        Me.Close()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
