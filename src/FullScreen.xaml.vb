' Shows an image in a borderless, maximized window sized to the primary screen. If the image is
' larger than the screen it is shrunk to fit, keeping its aspect ratio; otherwise it is drawn at
' its natural size. Either way it is centered with equal margins. Escape, the close button and the
' menu item each close the window, and the menu label is translated when the language is not "en".
Imports System.Windows.Input
Imports System.Windows.Media

Public Class FullScreen
    Private Sub FullScreen_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Me.Close()
    End Sub

    Private Sub FullScreen_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        SetLanguage()
    End Sub

    Private Sub FullScreen_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Windows.Input.Key.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub SetLanguage()
        ' For English the header from the markup is kept; any other language replaces it with the
        ' phrase stored under "134".
        If General.Lang = "en" Then
            Return
        End If

        mniCloseFullScreen.Header = General.Phrases.Item("134")
    End Sub

    Private Sub FullScreen_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.WindowStyle = Windows.WindowStyle.None
        Me.WindowState = Windows.WindowState.Maximized
        Me.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        Me.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width

        If Not FullScreenImage.Source Is Nothing Then
            If FullScreenImage.Source.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Or FullScreenImage.Source.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then
                ' Compares aspect ratios to pick the limiting side: a 4000x1000 image (ratio 4) on
                ' a 1920x1080 screen (about 1.78) is relatively wider, so width is pinned to 1920
                ' and height becomes 1920*1000/4000 = 480.
                If FullScreenImage.Source.Width / FullScreenImage.Source.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then
                    FullScreenImage.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
                    FullScreenImage.Height = FullScreenImage.Width * FullScreenImage.Source.Height / FullScreenImage.Source.Width
                Else
                    FullScreenImage.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
                    FullScreenImage.Width = FullScreenImage.Height * FullScreenImage.Source.Width / FullScreenImage.Source.Height
                End If

                ' The computed box already has the source's ratio, so filling it scales without
                ' distortion.
                FullScreenImage.Stretch = Stretch.Fill
            Else
                FullScreenImage.Width = FullScreenImage.Source.Width
                FullScreenImage.Height = FullScreenImage.Source.Height
                FullScreenImage.Stretch = Stretch.None
            End If

            ' Halving the leftover space on each axis centers the image; in the example the top
            ' and bottom margins are (1080-480)/2 = 300.
            FullScreenImage.Margin = New Windows.Thickness((Me.Width - FullScreenImage.Width) / 2, (Me.Height - FullScreenImage.Height) / 2, (Me.Width - FullScreenImage.Width) / 2, (Me.Height - FullScreenImage.Height) / 2)
        End If

        ' A left margin of window width minus button width pushes the button to the right edge.
        btnClose.Margin = New Windows.Thickness(Me.Width - btnClose.Width, 0, 0, 0)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub mniCloseFullScreen_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mniCloseFullScreen.Click
        Me.Close()
    End Sub
End Class
