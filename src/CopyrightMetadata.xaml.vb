Imports System.Windows

''' <summary>
''' Edits a CopyRight; a new window each time (OpenCopyrightMetadata). OK puts a new CopyRight into
''' CopyRightData, Cancel leaves CopyRightData as it came.
''' </summary>
Public Class CopyrightMetadata
    Inherits Window

    Public CopyRightData As CopyRight

    Private Sub SetLanguage()
        ' English keeps the texts from the XAML, and any other language takes each caption from
        ' the phrase table by number.
        If General.Lang <> "en" Then
            Me.Title = General.Phrases("537")
            chkEnabled.Content = General.Phrases("538")
            lblAuthor.Content = General.Phrases("539")
            lblCopyright.Content = General.Phrases("540")
            lblTitle.Content = General.Phrases("541")
            lblComment.Content = General.Phrases("542")
            btnOK.Content = General.Phrases("99")
            btnCancel.Content = General.Phrases("534")
        End If
    End Sub

    Private Sub CopyrightMetadata_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            SetLanguage()
            Dim Data As CopyRight = If(CopyRightData, New CopyRight With {.Enabled = True})
            chkEnabled.IsChecked = Data.Enabled
            txtAuthor.Text = Data.Author
            txtCopyright.Text = Data.Copyright
            txtTitle.Text = Data.Title
            txtComment.Text = Data.Comment
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        ' A new object is built instead of editing the one passed in, so the caller's original is
        ' unchanged until the caller adopts the result.
        CopyRightData = New CopyRight With {.Enabled = chkEnabled.IsChecked.Value, .Author = txtAuthor.Text,
            .Copyright = txtCopyright.Text, .Title = txtTitle.Text, .Comment = txtComment.Text}
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Close()
    End Sub

End Class
