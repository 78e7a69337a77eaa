Imports System.Windows
Imports Microsoft.Win32

''' <summary>
''' Shows one tip at a time; the check box is the registry value Tips that Window_Loaded reads.
''' </summary>
Public Class Tips

    ''' <summary>
    ''' The phrase ids of the tips, shown in turn.
    ''' </summary>
    Private ReadOnly TipIds As String() = {"389", "390", "391", "392", "393"}
    Private TipIndex As Integer

    Private Sub Tips_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        If General.Lang <> "en" Then
            Title = General.Phrases("38")
            btnNext.Content = General.Phrases("386")
            chkShowTips.Content = General.Phrases("387")
            btnClose.Content = General.Phrases("388")
        End If
        TipIndex = New Random().Next(TipIds.Length)
        txtTip.Text = General.Phrases(TipIds(TipIndex))
        chkShowTips.IsChecked = (GetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "Tips") = "1")
    End Sub

    Private Sub btnNext_Click(sender As Object, e As RoutedEventArgs) Handles btnNext.Click
        TipIndex = (TipIndex + 1) Mod TipIds.Length
        txtTip.Text = General.Phrases(TipIds(TipIndex))
    End Sub

    Private Sub chkShowTips_Click(sender As Object, e As RoutedEventArgs) Handles chkShowTips.Click
        SetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "Tips", If(chkShowTips.IsChecked, "1", "0"))
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
