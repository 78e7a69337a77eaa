''' <summary>
''' A window that closes when the user chooses to continue free, or opens a purchase page while
''' staying open; its two label texts are taken from Phrases when it loads.
''' </summary>
Public Class ProFeature

    Private Sub btnContinueFree_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnContinueFree.Click
        Me.Close()
    End Sub

    Private Sub btnBuyLicense_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnBuyLicense.Click
        ' Passing a web address to Process.Start opens it in the default browser; this window is
        ' not closed.
        System.Diagnostics.Process.Start("http://www.vendor.example/Products/uMark/Default.aspx")
    End Sub

    Private Sub ProFeature_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        lblContinueFree.Content = Phrases("19")
        lblBuy.Content = Phrases("153")
    End Sub
End Class
