Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input

''' <summary>
''' Interaction logic for About.xaml
''' </summary>
Partial Public Class About

    ''' <summary>
    ''' Passes the link's NavigateUri as the process file name, so the system chooses the program
    ''' that opens the address. Disposing the Process afterwards only releases this object and does
    ''' not end the launched program.
    ''' </summary>
    Private Sub Hyperlink_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Link As Hyperlink = CType(sender, Hyperlink)

        If Link IsNot Nothing Then
            Dim url As String = Link.NavigateUri.ToString()
            Dim proc As New System.Diagnostics.Process
            proc.StartInfo.FileName = url
            proc.Start()
            proc.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Languages other than "en" overwrite the text with phrase-table entries, while English keeps
    ''' the defaults from the XAML. Each hyperlink's Inlines are cleared first, so the phrase
    ''' replaces the default text instead of being appended to it.
    ''' </summary>
    Private Sub SetLanguage()

        If General.Lang <> "en" Then
            lblRights.Content = General.Phrases.Item("157")
            gbInfo.Header = General.Phrases.Item("158")

            hplBuy.Inlines.Clear()
            hplBuy.Inlines.Add(General.Phrases.Item("160"))
            hplEnterKey.Inlines.Clear()
            hplEnterKey.Inlines.Add(General.Phrases.Item("161"))
            hpluMarkHome.Inlines.Clear()
            hpluMarkHome.Inlines.Add(General.Phrases.Item("162"))
            hplSupport.Inlines.Clear()
            hplSupport.Inlines.Add(General.Phrases.Item("13"))
            imgFacebook.ToolTip = General.Phrases.Item("42")
            imgBlog.ToolTip = General.Phrases.Item("266")
            imgTwitter.ToolTip = General.Phrases.Item("264")
            imgGooglePlus.ToolTip = General.Phrases.Item("265")
            gbCredits.Header = General.Phrases.Item("163")
        End If
    End Sub

    ''' <summary>
    ''' Each icon handler opens one fixed address in the same way as Hyperlink_Click.
    ''' </summary>
    Private Sub imgFacebook_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgFacebook.MouseDown
        Dim proc As New System.Diagnostics.Process
        proc.StartInfo.FileName = "http://social.example/facebook"
        proc.Start()
        proc.Dispose()
    End Sub

    Private Sub imgBlog_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgBlog.MouseDown
        Dim proc As New System.Diagnostics.Process
        proc.StartInfo.FileName = "http://www.vendor.example/Products/uMark/Blog/"
        proc.Start()
        proc.Dispose()
    End Sub

    Private Sub imgTwitter_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgTwitter.MouseDown
        Dim proc As New System.Diagnostics.Process
        proc.StartInfo.FileName = "https://social.example/twitter"
        proc.Start()
        proc.Dispose()
    End Sub

    Private Sub imgGooglePlus_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgGooglePlus.MouseDown
        Dim proc As New System.Diagnostics.Process
        proc.StartInfo.FileName = "https://social.example/googleplus"
        proc.Start()
        proc.Dispose()
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the Key dialog closes.
    ''' </summary>
    Private Sub Register_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
        Dim RegisterKey As New Key
        RegisterKey.ShowDialog()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnOk.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Initialized fires before Loaded, so the text is localized before the window is first shown.
    ''' </summary>
    Private Sub About_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        SetLanguage()
    End Sub

    Private Sub About_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Title = "uMark 5.8"

        lblVersion.Content = "uMark 5.8"

        Dim sYear As Integer = 2005
        Dim eYear As Integer = DateTime.Today.Year

        ' A current year equal to the start year shows one year. Any later year shows a range,
        ' with the start year and the current year joined by a hyphen.
        If sYear = eYear Then
            lblCopyright.Content = String.Format("© {0} Landaren Technologies Private Limited", sYear)
        Else
            lblCopyright.Content = String.Format("© {0}-{1} Landaren Technologies Private Limited", sYear, eYear)
        End If

        ' Only the exact mode "Pro" shows the licensee name and hides the registration panel.
        ' Every other mode shows phrase 220 and the registration panel.
        If Main.Mode = "Pro" Then
            lblLicensedTo.Content = General.Phrases.Item("159") & " : " & Main.ClientName
            pnlRegistration.Visibility = System.Windows.Visibility.Collapsed
        Else
            lblLicensedTo.Content = General.Phrases.Item("220")
            pnlRegistration.Visibility = System.Windows.Visibility.Visible
        End If
    End Sub
End Class
