Imports System.Windows
Imports Microsoft.Win32

''' <summary>
''' The licence-key window: the licence server must accept the name and key before they are
''' stored and the program becomes the Pro edition.
''' </summary>
Public Class Key

    Private Sub Key_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        If General.Lang <> "en" Then
            Title = General.Phrases("161")
            lblName.Content = General.Phrases("380")
            lblKey.Content = General.Phrases("381")
            btnOK.Content = General.Phrases("99")
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Dim Accepted As Boolean = False
        Try
            ' Name and key are trimmed the same way for validation and for storage, so the stored
            ' pair is the validated pair. Any exception from the service counts as a rejection.
            Accepted = New Landaren.LicenseService().Validate(txtName.Text.Trim, txtKey.Text.Trim)
        Catch ex As Exception
            Accepted = False
        End Try
        If Not Accepted Then
            MsgBox(General.Phrases("382"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' The registry is written and Pro mode set only after acceptance. CheckLicense validates
        ' these stored values again at start.
        SetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "ClientName", txtName.Text.Trim)
        SetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "LicenseKey", txtKey.Text.Trim)
        Mode = "Pro"
        IsRegistered = True
        ClientName = txtName.Text.Trim
        MsgBox(General.Phrases("383"), MsgBoxStyle.Information)
        ' Setting DialogResult closes the dialog. After a rejection the window stays open for
        ' another try.
        Me.DialogResult = True
    End Sub
End Class
