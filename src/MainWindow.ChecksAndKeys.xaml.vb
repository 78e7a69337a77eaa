Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub mniDeSelectAllImages_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mniDeSelectAllImages.Click
        Dim cb As CheckBox
        Dim sp As StackPanel

        For i As Integer = 0 To lstImages.Items.Count - 1
            ' Each item's Content must be a StackPanel whose first child is the image's CheckBox,
            ' or these casts throw.
            sp = CType(lstImages.Items.Item(i).content, Windows.Controls.StackPanel)
            cb = CType(sp.Children(0), CheckBox)
            cb.IsChecked = False
        Next

    End Sub

    Private Sub mniToggleCheck_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mniToggleCheck.Click
        Dim cb As CheckBox
        Dim sp As StackPanel

        For i As Integer = 0 To lstImages.Items.Count - 1
            sp = CType(lstImages.Items.Item(i).content, Windows.Controls.StackPanel)
            cb = CType(sp.Children(0), CheckBox)
            ' An IsChecked of Nothing (indeterminate) counts as false here, so such a box becomes
            ' checked.
            If cb.IsChecked Then
                cb.IsChecked = False
            Else
                cb.IsChecked = True
            End If
        Next

    End Sub

    Private Sub chkImage_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Checking and unchecking share the same two steps, in this order.
        SetCurrentImage()
        RefreshWatermarks()
    End Sub

    Private Sub chkImage_UnChecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        SetCurrentImage()
        RefreshWatermarks()
    End Sub


    Private Sub Filter_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Windows.Input.Key.Enter Then
            ' ShowDialog blocks until the filter window closes.
            FilterWindow.Instance.ShowDialog()
        End If
    End Sub

    Private Sub Copyright_KeyDown(ByVal sender As System.Object, ByVal e As KeyEventArgs)
        If e.Key = Input.Key.Return Then
            OpenCopyrightMetadata()
        End If
    End Sub

    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' The equality test requires Control alone, so Ctrl+Shift+S does not start.
        If e.Key = Input.Key.S And Keyboard.Modifiers = ModifierKeys.Control Then
            ' Both arguments are Nothing, so btnStart_Click must not read sender or e.
            btnStart_Click(Nothing, Nothing)
        End If
    End Sub

End Class
