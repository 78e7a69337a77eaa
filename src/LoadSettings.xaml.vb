' Dialog that lists saved settings files (*.ucs) from the per-user application-data Settings
' folder and lets the user pick one, delete one, or mark one for auto-loading. Each file becomes a
' Label in lstSettings whose Content is the file name without extension. That name is the shared
' key between the list, the path on disk and the AutoLoadSetting registry value under the current
' user. The chosen name is returned in the public Setting field together with DialogResult True.
' The auto-load entry is shown in bold, and the toggle caption switches between phrases 334 and
' 335.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes
Partial Public Class LoadSettings
    Inherits Window

    ''' <summary>
    ''' Filled with the selected name on load, double-click or delete, and read by the caller after
    ''' a True dialog result.
    ''' </summary>
    Public Setting As String
    ''' <summary>
    ''' The trailing backslash lets a name plus ".ucs" be appended directly, as the delete handler
    ''' does.
    ''' </summary>
    Dim SettingsDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\uMark\Settings\"

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A missing folder leaves the list empty instead of throwing.
        If IO.Directory.Exists(SettingsDir) Then
            Dim AutoLoadSetting As String = Main.GetRegValue(Microsoft.Win32.Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoLoadSetting")
            For Each _file As String In IO.Directory.GetFiles(SettingsDir, "*.ucs")
                Dim lbl As New Label
                lbl.Padding = New Thickness(0)
                Dim SettingName As String = System.IO.Path.GetFileNameWithoutExtension(_file)
                lbl.Content = SettingName

                ' The registry value is trimmed before comparison, so stray spaces around the
                ' stored name still match the file name.
                If Not String.IsNullOrEmpty(AutoLoadSetting) AndAlso AutoLoadSetting.Trim = SettingName Then
                    lbl.FontWeight = FontWeights.Bold
                End If

                lstSettings.Items.Add(lbl)
            Next
        End If
    End Sub

    Private Sub SetLanguage()
        ' For English the captions from the XAML are kept; for other languages they are
        ' overwritten from the phrase table.
        If General.Lang <> "en" Then
            Me.Title = General.Phrases("141")
            lblLoad.Content = General.Phrases("142")
            lblDelete.Content = General.Phrases("143")

            lblAutoLoad.Content = General.Phrases("334")
        End If

    End Sub

    Private Sub btnLoadSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnLoadSettings.Click

        ' With no selection the button does nothing and the window stays open.
        If lstSettings.SelectedIndex <> -1 Then
            Dim ls As Label = TryCast(lstSettings.Items.Item(lstSettings.SelectedIndex), Label)
            If Not ls Is Nothing Then
                Setting = ls.Content.ToString
            End If
            Me.DialogResult = True
            Close()
        End If
    End Sub

    Private Sub btnDeleteSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnDeleteSettings.Click
        If lstSettings.SelectedIndex <> -1 Then
            If MsgBox(General.Phrases("144"), vbYesNo) = MsgBoxResult.Yes Then
                Dim ls As Label = TryCast(lstSettings.Items.Item(lstSettings.SelectedIndex), Label)
                If Not ls Is Nothing Then
                    Setting = ls.Content.ToString
                End If
                Dim strPath As String = SettingsDir & Setting & ".ucs"
                If System.IO.File.Exists(strPath) = True Then
                    System.IO.File.Delete(strPath)
                End If
                ' The list entry is removed whether or not the file was still on disk.
                lstSettings.Items.RemoveAt(lstSettings.SelectedIndex)

            End If
        End If
    End Sub

    Private Sub lstSettings_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lstSettings.MouseDoubleClick
        If lstSettings.SelectedIndex <> -1 Then
            Dim ls As Label = TryCast(lstSettings.Items.Item(lstSettings.SelectedIndex), Label)
            If Not ls Is Nothing Then
                Setting = ls.Content.ToString
            End If
            Me.DialogResult = True
            Close()
        End If
    End Sub

    ''' <summary>
    ''' SetLanguage runs at Initialized, before Loaded fills the list.
    ''' </summary>
    Private Sub Window_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        SetLanguage()
    End Sub

    Private Sub btnAutoLoad_Click(sender As Object, e As RoutedEventArgs) Handles btnAutoLoad.Click
        If lstSettings.SelectedIndex <> -1 Then
            Dim ls As Label = TryCast(lstSettings.Items.Item(lstSettings.SelectedIndex), Label)
            If Not ls Is Nothing Then
                Dim AutoLoadSetting As String = Main.GetRegValue(Microsoft.Win32.Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoLoadSetting")
                If Not String.IsNullOrEmpty(AutoLoadSetting) Then AutoLoadSetting = AutoLoadSetting.Trim

                Dim _setting As String = ls.Content.ToString
                If Not String.IsNullOrEmpty(_setting) Then _setting = _setting.Trim

                ' The caption decides the direction. Phrase 334 means the selection is not the
                ' auto-load entry, so it becomes one; otherwise the registry value is deleted and
                ' the label is unbolded.
                If lblAutoLoad.Content = General.Phrases("334") Then

                    'if exists remove the bold
                    For Each _item As Label In lstSettings.Items
                        If _item.Content = AutoLoadSetting Then
                            _item.FontWeight = FontWeights.Normal
                            Exit For
                        End If
                    Next

                    Main.SetRegValue(Microsoft.Win32.Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoLoadSetting", _setting)
                    lblAutoLoad.Content = General.Phrases("335")

                    'Make Label Font bold
                    ls.FontWeight = FontWeights.Bold

                Else
                    Main.DeleteRegValue(Microsoft.Win32.Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoLoadSetting")
                    lblAutoLoad.Content = General.Phrases("334")

                    'Make Label Font Normal
                    ls.FontWeight = FontWeights.Normal
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Keeps the toggle caption in step with the registry so the next click on btnAutoLoad goes the
    ''' right way. For example, selecting the stored name shows phrase 335.
    ''' </summary>
    Private Sub lstSettings_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lstSettings.SelectionChanged
        If lstSettings.SelectedIndex <> -1 Then
            Dim ls As Label = TryCast(lstSettings.Items.Item(lstSettings.SelectedIndex), Label)
            If Not ls Is Nothing Then
                Dim AutoLoadSetting As String = Main.GetRegValue(Microsoft.Win32.Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoLoadSetting")
                If Not String.IsNullOrEmpty(AutoLoadSetting) Then AutoLoadSetting = AutoLoadSetting.Trim

                Dim _setting As String = ls.Content.ToString
                If Not String.IsNullOrEmpty(_setting) Then _setting = _setting.Trim

                If _setting = AutoLoadSetting Then
                    lblAutoLoad.Content = General.Phrases("335")
                Else
                    lblAutoLoad.Content = General.Phrases("334")
                End If
            End If
        End If
    End Sub
End Class
