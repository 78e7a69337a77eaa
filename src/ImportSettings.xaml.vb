' Dialog window that asks for a folder and returns True through DialogResult when confirmed. Its
' group header, note, label, icon and title are filled from the General.Phrases table according to
' ImportType. Because Initialized has already applied the default mode 0, setting ImportType
' afterwards repaints those texts.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging

Partial Public Class ImportSettings
    Inherits Window

    Dim _ImportType As Integer = 0

    ''' <summary>
    ''' Setting a value immediately reapplies the texts and icon, so a caller can switch the mode
    ''' after the window exists.
    ''' </summary>
    Public Property ImportType As Integer
        Get
            Return _ImportType
        End Get
        Set(value As Integer)
            _ImportType = value
            SetLanguage()
        End Set
    End Property

    Private Sub ImportSettings_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        SetLanguage()
    End Sub
    Private Sub SetLanguage()
        gbSettings.Header = General.Phrases("167")
        btnSelectFolder.Content = General.Phrases("54")

        ' Mode 1 and the fallback share the import icon but use different phrases, while mode 2
        ' uses the export icon. Any other value, including the default 0, takes the last branch.
        If ImportType = 1 Then
            txtNote.Text = General.Phrases("299")
            lblImport.Content = General.Phrases("314")
            imgImport.Source = New BitmapImage(New Uri("/uMark5;component/Images/import_icon.png", UriKind.Relative))
            Me.Title = General.Phrases("299")
        ElseIf ImportType = 2 Then
            lblImport.Content = General.Phrases("301")
            txtNote.Text = General.Phrases("300")
            imgImport.Source = New BitmapImage(New Uri("/uMark5;component/Images/export.png", UriKind.Relative))
            Me.Title = General.Phrases("301")
        Else
            txtNote.Text = General.Phrases("168")
            lblImport.Content = General.Phrases("169")
            imgImport.Source = New BitmapImage(New Uri("/uMark5;component/Images/import_icon.png", UriKind.Relative))
            Me.Title = General.Phrases("169")
        End If
    End Sub

    Private Sub btnSelectFolder_Click(sender As Object, e As RoutedEventArgs) Handles btnSelectFolder.Click
        Dim fldDialog As New System.Windows.Forms.FolderBrowserDialog

        ' Only an OK result copies the chosen path into the text box; cancelling leaves any
        ' earlier path in place.
        If fldDialog.ShowDialog() = Forms.DialogResult.OK Then
            Me.txtDirectory.Text = fldDialog.SelectedPath
        End If
    End Sub
    Private Sub btnImport_Click(sender As Object, e As RoutedEventArgs) Handles btnImport.Click
        ' Setting DialogResult gives the ShowDialog caller a True result.
        Me.DialogResult = True
        Close()
    End Sub

End Class
