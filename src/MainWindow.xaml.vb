' Sets up and tears down the application's main window. On load, while the image list is empty, it
' places each tool window near the right edge of the primary screen and disables the view buttons.
' It then reads per-user registry values to set menu state, offer first-run steps, auto-load a
' saved setting, show tips and start a version-check timer. On close, it clears the temp folder
' and shuts the whole application down.
Imports System.IO
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private DragInProgress As Boolean
    Private DoubleClickinProgress As Boolean
    Private DragLabel As System.Windows.Controls.Label
    Private OriginalLabelMousePos As System.Windows.Point
    Private WMarkCount As Integer
    Private ShapeCount As Integer
    Public ImageActualWidth As Integer
    Public ImageActualHeight As Integer
    Public CurrentImage As Integer
    ''' <summary>
    ''' Set to True on first load with an empty list, so the preview starts in fit-to-screen mode.
    ''' </summary>
    Private FitScreenMode As Boolean
    Public LoadedSettings As New List(Of String)
    Private MoveFlag As Boolean
    Private PhotoEffect As New PhotoEffects
    Private CopyrightData As CopyRight = Nothing

    Private WaterMarkInProgress As Boolean

    Private OutputFormat As New OutputOptions

    Private FailedImages As Integer
    Private SuccessiveFailed As Integer
    Private PreviousWatermark As Watermark

    Private SaveError As String

    Private SaveLastWatermark As Boolean = False

    Private originalWidth As Double
    Private originalHeight As Double
    Private LabelHeight As Double = 0
    Private LabelWidth As Double = 0
    Private OutputImages As String = ""
    Private Rotation As Integer
    Public InputImageList As New List(Of InputImage)
    Private doc As iTextSharp.text.Document
    Private PDFFileStream As FileStream
    Private FilterListItem As System.Windows.Controls.ListViewItem


    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property SettingsDir As String
        Get
            ' The getter ensures the folder exists, so callers can write into it without checking
            ' first. The setter discards its value, so the path cannot be changed.
            Dim SettingsPath As String = AppDataDir & "\Settings\"
            If Not Directory.Exists(SettingsPath) Then
                Directory.CreateDirectory(SettingsPath)
            End If
            Return SettingsPath
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property AppDataDir As String
        Get
            ' Builds the per-user application data folder and creates it on first read.
            ' SettingsDir depends on this, so reading SettingsDir creates both folders.
            Dim AppDataPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\uMark\"
            If Not Directory.Exists(AppDataPath) Then
                Directory.CreateDirectory(AppDataPath)
            End If
            Return AppDataPath
        End Get
        Set(value As String)
        End Set
    End Property

    Private Sub MainWindow_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed

        'delete all temp files
        Dim TempFolder As String = System.Environment.GetEnvironmentVariable("temp") & "\uMark\"
        ' Only the files directly inside the temp folder are deleted; subfolders and the folder
        ' itself remain.
        If Directory.Exists(TempFolder) Then
            Dim d As New DirectoryInfo(TempFolder)
            For Each fi As System.IO.FileInfo In d.GetFiles
                ' A file that is still held open stays in the folder.
                Try
                    fi.Delete()
                Catch ex As Exception
                End Try
            Next

        End If
        ' Shutdown ends the application even while the singleton tool windows are still open, so
        ' they cannot keep the process alive.
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try

            ' Window layout runs only while no image is listed. Each tool window's Left is the
            ' primary screen width minus a fixed offset. For example, on a 1920-pixel-wide screen
            ' the watermark window's left edge is at 1300 and the filter window's is at 1610.
            If lstImages.Items.Count = 0 Then

                ' The watermark window's position is also stored in General, presumably so other
                ' code can reuse it.
                General.SettingsWindowLeft = CInt(SystemParameters.PrimaryScreenWidth - 620)
                General.SettingsWindowTop = 30

                WatermarkSettingsWindow.Instance.Left = General.SettingsWindowLeft
                WatermarkSettingsWindow.Instance.Top = General.SettingsWindowTop


                ShapeSettings.Instance.Left = SystemParameters.PrimaryScreenWidth - 510
                ShapeSettings.Instance.Top = 30

                EffectsSettings.Instance.Left = SystemParameters.PrimaryScreenWidth - 460
                EffectsSettings.Instance.Top = 30

                QRWindowSettings.Instance.Top = 30
                QRWindowSettings.Instance.Left = SystemParameters.PrimaryScreenWidth - 410

                FilterWindow.Instance.Top = 30
                FilterWindow.Instance.Left = SystemParameters.PrimaryScreenWidth - 310


                btnFitScreen.IsEnabled = False
                btnFullSize.IsEnabled = False
                btnZoomIn.IsEnabled = False
                btnZoomOut.IsEnabled = False
                btnFullScreen.IsEnabled = False
                FitScreenMode = True

                EnableDisableWaterMarkControls()

            End If

            EnableDisableWaterMarkControls()
            General.InitializeExifTags()

            ' The menu check mirrors the stored value; any value other than "1" leaves the item
            ' unchecked.
            If GetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "Add") = "1" Then
                mniExplorerContext.IsChecked = True
            Else
                mniExplorerContext.IsChecked = False
            End If

            ' A mode that is neither "Pro" nor "Free" keeps the register item and adds no label.
            If Main.Mode = "Pro" Then
                mniRegister.Visibility = System.Windows.Visibility.Collapsed
            Else
                If Main.Mode = "Free" Then

                    Dim TrialLabel As Label

                    ' An empty label named TrialWatermark is placed on the preview canvas, where
                    ' other code can find it by that name.
                    TrialLabel = New Label
                    TrialLabel.Name = "TrialWatermark"
                    Me.CanvasPreview.Children.Add(TrialLabel)

                End If
            End If

            ' Pumps pending messages so the window is drawn before any first-run dialogs block it.
            General.DoEvents()
            If Main.FirstRun = True Then


                If MsgBox(General.Phrases("172"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Main.AddToExplorer()
                End If


                ' Settings are imported only if the user agrees and a Settings folder exists under
                ' the install path read from the older registry key.
                Dim OldSettingsPath As String = GetRegValue(Registry.CurrentUser, "Software\Landaren\uMark Pro", "InstallPath") & "\Settings"


                If Not String.IsNullOrEmpty(OldSettingsPath) Then
                    If Directory.Exists(OldSettingsPath) Then
                        If MsgBox(General.Phrases("171"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            Main.ImportOldSettings()
                        End If
                    End If

                End If



                If Not Directory.Exists(Me.SettingsDir) Then
                    Directory.CreateDirectory(Me.SettingsDir)
                End If

            End If

            If Main.Mode = "Free" Then
                lblVersionStatus.Content = General.Phrases("205")
            Else
                lblVersionStatus.Content = General.Phrases("206")
            End If

            Dim AutoLoadSetting As String = GetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoLoadSetting")

            If Not String.IsNullOrEmpty(AutoLoadSetting) Then
                ' The saved name gets the .ucs extension inside SettingsDir. For example,
                ' "Default" resolves to SettingsDir\Default.ucs. A missing file is silently
                ' skipped.
                Dim SettingsFileName As String = Path.Combine(Me.SettingsDir, AutoLoadSetting & ".ucs")
                If File.Exists(SettingsFileName) Then
                    LoadSetting(AutoLoadSetting)
                End If
            End If


            If GetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "Tips") = "1" Then
                Dim frmTips As New Tips
                ' ShowDialog is modal, so the rest of the loading steps wait until the tips window
                ' closes.
                frmTips.ShowDialog()
            End If

            Dim AutoCheck As String = GetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoCheckLatestVersion")
            ' An empty AutoCheckLatestVersion value starts a timer whose first tick is 30 seconds
            ' after load. Any other value starts no timer.
            If AutoCheck = "" Then
                Dim VersionTimer As New System.Windows.Threading.DispatcherTimer
                VersionTimer.Interval = New TimeSpan(0, 0, 30)

                AddHandler VersionTimer.Tick, AddressOf VersionTimer_Tick
                VersionTimer.Start()
            End If

        Catch ex As Exception
            ' Any failure is logged and the remaining load steps are skipped, so the window still
            ' opens.
            Main.LogError(ex)
        End Try

    End Sub

End Class
