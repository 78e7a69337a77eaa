Imports System.IO
Imports System.Windows
Imports System.Xml.Linq

''' <summary>
''' The options of a watermarking run: output folder, format and JPEG quality. One instance, kept by
''' the main window and shown for each run; it hides instead of closing, and Accepted tells whether
''' OK ended it. The options are kept in OutputSettings.xml beside the program.
''' </summary>
Partial Public Class OutputOptions
    Inherits Window

    Public Accepted As Boolean
    Private ReadOnly SettingsFile As String = AppDomain.CurrentDomain.BaseDirectory & "OutputSettings.xml"
    ' One extension per entry of cmbFormat: "" keeps the source's own, ".pdf" makes one PDF of all images.
    Private ReadOnly Extensions() As String = {"", ".jpg", ".png", ".bmp", ".gif", ".tif", ".pdf"}

    Public ReadOnly Property OutputFolder As String
        Get
            Return txtOutputFolder.Text.Trim
        End Get
    End Property

    Public ReadOnly Property Extension As String
        Get
            Return Extensions(Math.Max(cmbFormat.SelectedIndex, 0))
        End Get
    End Property

    Public ReadOnly Property Quality As Integer
        Get
            Return CInt(sldQuality.Value)
        End Get
    End Property

    Private Sub Window_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Try
            SetLanguage()
            If File.Exists(SettingsFile) Then
                Dim Settings As XElement = XElement.Load(SettingsFile)
                txtOutputFolder.Text = Settings.<OutputFolder>.Value
                cmbFormat.SelectedIndex = CInt(Settings.<Format>.Value)
                sldQuality.Value = CInt(Settings.<Quality>.Value)
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub SetLanguage()
        If General.Lang <> "en" Then
            Title = General.Phrases("580")
            lblOutputFolder.Content = General.Phrases("581")
            btnBrowse.Content = General.Phrases("54")
            lblFolderHint.Content = General.Phrases("582")
            lblFormat.Content = General.Phrases("583")
            cbiSameAsSource.Content = General.Phrases("584")
            cbiPDF.Content = General.Phrases("585")
            lblQuality.Content = General.Phrases("586")
            btnOK.Content = General.Phrases("99")
            btnCancel.Content = General.Phrases("587")
        End If
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As RoutedEventArgs) Handles btnBrowse.Click
        Using Dialog As New System.Windows.Forms.FolderBrowserDialog
            Dialog.Description = General.Phrases("588")
            Dialog.SelectedPath = OutputFolder
            If Dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then txtOutputFolder.Text = Dialog.SelectedPath
        End Using
    End Sub

    ''' <summary>
    ''' Saves the options and gives every source folder of the main window its output folder: the
    ''' chosen one, or its own Watermarked subfolder when none is chosen.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            For Each Source As InputImage In CType(Owner, MainWindow).InputImageList
                Source.OutputDirectory = If(OutputFolder = "", Source.ImageDirectory & "\Watermarked", OutputFolder)
            Next
            Accepted = True
            Hide()
            Dim Settings As XElement = <OutputSettings>
                                           <OutputFolder><%= OutputFolder %></OutputFolder>
                                           <Format><%= cmbFormat.SelectedIndex %></Format>
                                           <Quality><%= Quality %></Quality>
                                       </OutputSettings>
            Settings.Save(SettingsFile)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Cancel and the close box hide the window, so that it can be shown for the next run.
    ''' </summary>
    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Accepted = False
        e.Cancel = True
        Hide()
    End Sub
End Class
