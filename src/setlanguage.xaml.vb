Imports System.IO
Imports System.Xml
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Lets the user pick the interface language from the language folders installed beside the
''' program, and fetch more from a web list. On load, LoadLanguages scans two-letter subfolders for
''' a phrases.lr XML file, fills the combo box and preselects the entry whose code matches the
''' shared Lang value. The more-languages link downloads an XML index into the list box and keeps
''' each entry's archive path in its Tag. The download button fetches that archive to the temp
''' folder, unzips it into the Languages folder and rescans. OK stores a changed choice in Lang and
''' in the current user's registry, then closes the dialog with a true result.
''' </summary>
Public Class SetLanguage


    ''' <summary>
    ''' The placeholder item and wait cursor are set first, and DoEvents lets the window repaint
    ''' before the blocking download starts.
    ''' </summary>
    Private Sub hplMoreLanguages_Click(sender As Object, e As RoutedEventArgs) Handles hplMoreLanguages.Click
        gbLanguages.Visibility = Windows.Visibility.Visible
        Dim lbItem As New ListBoxItem
        lbItem.Content = Phrases.Item("181")
        lbLanguages.Items.Add(lbItem)
        Me.Cursor = Cursors.Wait
        DoEvents()
        Try
            Dim url As String = "http://www.landaren.example/Products/uMark/Lang/default.xml"
            Dim result As String
            Using webClient As New System.Net.WebClient()
                webClient.Encoding = System.Text.Encoding.UTF8
                result = webClient.DownloadString(url)
            End Using
            ' The placeholder is cleared only once the index has arrived; each Language element's
            ' text becomes the display name, and its file attribute becomes the archive path that
            ' btnDownload_Click uses.
            lbLanguages.Items.Clear()
            Dim tempDoc As New XmlDocument
            tempDoc.LoadXml(result)
            Dim refNodes As XmlNodeList
            refNodes = tempDoc.SelectNodes("Languages/Language")
            For Each refNode As XmlNode In refNodes
                Dim tempItem As New ListBoxItem
                tempItem.Content = refNode.InnerText
                tempItem.Tag = refNode.Attributes("file").Value
                lbLanguages.Items.Add(tempItem)
            Next
            btnDownload.IsEnabled = True
            tempDoc = Nothing
        Catch ex As Exception
            MsgBox(Phrases.Item("182"), MsgBoxStyle.Exclamation)
            lbLanguages.Items.Clear()
            btnDownload.IsEnabled = False
        Finally
            Me.Cursor = Cursors.Arrow
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        ' A choice is saved and announced only when a language is selected and its code differs
        ' from the current one; otherwise the dialog just closes.
        If cmbLanguage.SelectedIndex > -1 AndAlso CType(cmbLanguage.SelectedItem, ComboBoxItem).Tag <> Lang Then
            Lang = CType(cmbLanguage.SelectedItem, ComboBoxItem).Tag
            SetRegValue(Microsoft.Win32.Registry.CurrentUser, "Software\Landaren\uMark 5", "Lang", Lang)
            MsgBox(Phrases.Item("183"), MsgBoxStyle.Information)
        End If
        Me.DialogResult = True
    End Sub

    Private Sub LocalizeControls()
        ' English needs no replacement, so the XAML texts stay as they are when Lang is en.
        If Lang <> "en" Then
            Title = Phrases.Item("50")

            lblSelect.Content = Phrases.Item("50")

            btnOK.Content = Phrases.Item("99")

            hplMoreLanguages.Inlines.Clear()
            hplMoreLanguages.Inlines.Add(Phrases.Item("178"))

            gbLanguages.Header = Phrases.Item("179")

            btnDownload.Content = Phrases.Item("180")

        End If
    End Sub

    ''' <summary>
    ''' Initialized fires before Loaded, so the texts are localized before the language list is
    ''' built.
    ''' </summary>
    Private Sub SetLanguage_Initialized(sender As Object, e As System.EventArgs) Handles Me.Initialized
        LocalizeControls()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        LoadLanguages()
    End Sub

    Private Sub LoadLanguages()
        Dim DirPath As String = System.AppDomain.CurrentDomain.BaseDirectory & "\Languages"
        Dim mDirectory As DirectoryInfo = New DirectoryInfo(DirPath)
        Dim mLanguages() As DirectoryInfo = mDirectory.GetDirectories
        cmbLanguage.Items.Clear()

        For Each mLanguage In mLanguages
            ' Only folders with two-character names, such as de or fr, count as language folders.
            If mLanguage.Name.Length = 2 Then
                Dim FilePath As String = mLanguage.FullName & "\phrases.lr"
                If File.Exists(FilePath) Then
                    ' A file that cannot be parsed, or that lacks the Language node or its code
                    ' attribute, is skipped without any message.
                    Try
                        Dim mDoc As New XmlDocument
                        mDoc.Load(FilePath)
                        Dim mNode As XmlNode = mDoc.SelectSingleNode("LanguagePhrases/Language")
                        Dim cmbItem As New ComboBoxItem
                        cmbItem.Content = mNode.InnerText
                        cmbItem.Tag = mNode.Attributes("code").Value
                        If Lang = mNode.Attributes("code").Value Then cmbItem.IsSelected = True
                        cmbLanguage.Items.Add(cmbItem)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As RoutedEventArgs) Handles btnDownload.Click
        If lbLanguages.SelectedIndex > -1 Then
            Try
                btnDownload.IsEnabled = False
                Dim url As String = "http://www.landaren.example/Products/uMark/Lang/"
                url += CType(lbLanguages.SelectedItem, ListBoxItem).Tag
                Dim tmp As String = System.IO.Path.GetTempPath
                ' Only the file-name part of the Tag is kept, so a Tag of sub/de.zip is saved as
                ' de.zip in the temp folder.
                tmp += System.IO.Path.GetFileName(CType(lbLanguages.SelectedItem, ListBoxItem).Tag)
                Dim Dir As String = System.AppDomain.CurrentDomain.BaseDirectory & "Languages\"
                Using webClient As New System.Net.WebClient()
                    webClient.DownloadFile(url, tmp)
                End Using
                If File.Exists(tmp) Then
                    Dim fz As New Landaren.SharpZipLib.Zip.FastZip
                    ' Every entry in the archive is extracted into Languages, and LoadLanguages
                    ' then rescans so the new language appears in the combo box at once.
                    fz.ExtractZip(tmp, Dir, "")
                    fz = Nothing
                    LoadLanguages()
                    MsgBox(Phrases.Item("185"), MsgBoxStyle.Information)
                Else
                    MsgBox(Phrases.Item("184"), MsgBoxStyle.Exclamation)
                End If
            Catch ex As Exception
                MsgBox(Phrases.Item("184"), MsgBoxStyle.Exclamation)
            Finally
                ' The button is re-enabled whether the download succeeded or failed.
                btnDownload.IsEnabled = True
            End Try
        End If
    End Sub
End Class
