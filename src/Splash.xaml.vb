Imports System.Windows

''' <summary>
''' Shown to an unregistered copy. Only continuing free or a licence key that the server accepts
''' activates the program; closed any other way, IsActivated stays False.
''' </summary>
Public Class Splash

    Private Sub Splash_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        If General.Lang <> "en" Then
            txtMessage.Text = General.Phrases("384")
            btnContinue.Content = General.Phrases("385")
            btnBuy.Content = General.Phrases("160")
            btnEnterKey.Content = General.Phrases("161")
        End If
    End Sub

    Private Sub btnContinue_Click(sender As Object, e As RoutedEventArgs) Handles btnContinue.Click
        IsActivated = True
        Me.Close()
    End Sub

    Private Sub btnBuy_Click(sender As Object, e As RoutedEventArgs) Handles btnBuy.Click
        Process.Start("http://www.vendor.example/Products/uMark/Default.aspx")
    End Sub

    Private Sub btnEnterKey_Click(sender As Object, e As RoutedEventArgs) Handles btnEnterKey.Click
        Dim RegisterKey As New Key
        RegisterKey.ShowDialog()
        If IsRegistered Then
            IsActivated = True
            Me.Close()
        End If
    End Sub
End Class
