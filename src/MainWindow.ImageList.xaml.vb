' Manages the main window's list of input images, the interface language, an occasional update
' check and the dialogs that create text, image and shape watermarks. Each list entry is a
' ListBoxItem holding a horizontal StackPanel of checkbox, icon and path label, and other methods
' find the path and the check state by child position. Picking a file adds entries and may add an
' InputImage record for its folder. Selecting an entry works out CurrentImage, sets imgPreview.Tag
' to the path and refreshes the preview, and the text watermark dialog later reads that Tag as its
' preview image.
Imports System.IO
Imports uMark5.General
Imports Microsoft.Win32
Imports WpfToolkitLibrary
Imports System.Windows.Media.Animation
Imports System.Drawing
Imports AForge.Imaging.Filters
Imports AForge.Imaging
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Controls
Imports System.Windows
Imports Gma.QrCodeNet.Encoding


Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Shared"
    ''' <summary>
    ''' Replaces menu, label and tooltip captions with entries from the Phrases table, keyed by
    ''' number, but only when Lang is not "en"; with "en" every caption keeps the value it already
    ''' has.
    ''' </summary>
    Private Sub SetLanguage()
        Try
            If Lang <> "en" Then
                mniFile.Header = Phrases("20")
                mniWatermark.Header = Phrases("46")
                mniOptions.Header = Phrases("49")
                mniHelp.Header = Phrases("23")
                mniAddImages.Header = Phrases("7")
                mniAddFolder.Header = Phrases("5")
                mnuStartWatermarking.Header = Phrases("40")
                mniExit.Header = Phrases("19")
                mniAddFilter.Header = Phrases("297")
                mniAddFilter2.Header = Phrases("297")
                mniAddTextWaterMark2.Header = Phrases("9")
                mniAddImageWaterMark2.Header = Phrases("6")
                mniAddSaveWateMarks.Header = Phrases("8")
                mniRemoveSelectedWaterMark2.Header = Phrases("35")
                mniMoveUp.Header = Phrases("27")
                mniMoveDown.Header = Phrases("26")
                mniSaveWatermark.Header = Phrases("36")
                mnuImportSettings.Header = Phrases("25")
                mniExplorerContext.Header = Phrases("39")
                mniLanguage.Header = Phrases("50")
                mniHelpFile.Header = Phrases("24")
                mniVideoTutorials.Header = Phrases("43")
                mniSupport.Header = Phrases("13")
                mnuTips.Header = Phrases("38")
                mniRegister.Header = Phrases("31")
                mnuCheckLatestVersion.Header = Phrases("12")
                mniAbout.Header = Phrases("3")
                mniFacebook.Header = Phrases("42")
                mniBlog.Header = Phrases("44")
                mniAutoRotateImages.Header = Phrases("227")
                lblActualSize.Content = Phrases("4")
                lblFitScreen.Content = Phrases("21")
                lblZoomIn.Content = Phrases("47")
                lblZoomOut.Content = Phrases("48")
                lblFullScreen.Content = Phrases("22")
                imgFacebook.ToolTip = Phrases("42")
                imgBlog.ToolTip = Phrases("266")
                imgTwitter.ToolTip = Phrases("264")
                imgGooglePlus.ToolTip = Phrases("265")
                mniAddBorder.Header = Phrases("263")
                mniAddBorder2.Header = Phrases("263")
                mniAddShape.Header = Phrases("262")
                mniAddShape2.Header = Phrases("262")
                mniAddQRCode.Header = Phrases("276")
                mniAddQRCode2.Header = Phrases("276")
                mnuExportSettings.Header = Phrases("301")
                mnuImportWatermarkSettings.Header = Phrases("314")
                mniAddCopyRight.Header = Phrases("336")
                mniAddCopyRight2.Header = Phrases("336")


                ' Context menu items are reached by position, so these indices must follow the
                ' order of items in the WaterMarkContextMenu resource; positions 8, 11 and 14 get
                ' no caption here.
                With CType(Me.Resources("WaterMarkContextMenu"), ContextMenu)
                    CType(.Items(0), MenuItem).Header = Phrases("9")
                    CType(.Items(1), MenuItem).Header = Phrases("6")
                    CType(.Items(2), MenuItem).Header = Phrases("262")
                    CType(.Items(3), MenuItem).Header = Phrases("276")
                    CType(.Items(7), MenuItem).Header = Phrases("8")
                    CType(.Items(6), MenuItem).Header = Phrases("336")
                    CType(.Items(4), MenuItem).Header = Phrases("263")
                    CType(.Items(9), MenuItem).Header = Phrases("35")
                    CType(.Items(10), MenuItem).Header = Phrases("33")
                    CType(.Items(12), MenuItem).Header = Phrases("27")
                    CType(.Items(13), MenuItem).Header = Phrases("26")
                    CType(.Items(15), MenuItem).Header = Phrases("36")
                    CType(.Items(5), MenuItem).Header = Phrases("296")
                End With
                With CType(Me.Resources("ImageContextMenu"), ContextMenu)
                    CType(.Items(0), MenuItem).Header = Phrases("7")
                    CType(.Items(1), MenuItem).Header = Phrases("5")
                    CType(.Items(2), MenuItem).Header = Phrases("34")
                    CType(.Items(3), MenuItem).Header = Phrases("32")
                End With
                mniActualSize.Header = Phrases("4")
                mniFitScreen.Header = Phrases("21")
                mniZoomIn.Header = Phrases("47")
                mniZoomout.Header = Phrases("48")
                mniFullScreen.Header = Phrases("22")
                lblAddImages.Content = Phrases("7")
                lblAddFolder.Content = Phrases("5")
                mniRemoveSelectedImage.Header = Phrases("34")
                mniRemoveAllImages.Header = Phrases("32")
                mniSelectAllImages.Header = Phrases("321")
                mniDeSelectAllImages.Header = Phrases("322")
                mniToggleCheck.Header = Phrases("323")

                lblAddWatermark.Content = Phrases("10")
                mniAddTextWatermark.Header = Phrases("9")
                mniAddImageWatermark.Header = Phrases("6")
                mniAddSavedWatermark.Header = Phrases("8")
                btnMoveUp.ToolTip = Phrases("27")
                btnMoveDown.ToolTip = Phrases("26")
                btnSaveWatermark.ToolTip = Phrases("36")
                mniRemoveSelectedWaterMark.Header = Phrases("35")
                mniRemoveAllWatermarks.Header = Phrases("33")
                ' lblStart and mnuStartWatermarking are each assigned twice, so both end with
                ' phrase 279.
                lblStart.Content = Phrases("40")
                lblStart.Content = Phrases("279")
                mnuStartWatermarking.Header = Phrases("279")

            End If


        Catch ex As Exception
            ' Any failure is logged and every caption after the failing line keeps its old text.
            LogError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stops the firing timer before checking, so each start of the timer leads to one check at
    ''' most.
    ''' </summary>
    Private Sub VersionTimer_Tick(ByVal Sender As Object, ByVal e As System.EventArgs)

        Dim VersionTimer As System.Windows.Threading.DispatcherTimer = DirectCast(Sender, System.Windows.Threading.DispatcherTimer)
        VersionTimer.Stop()
        LatestVersionCheck()
    End Sub

    ''' <summary>
    ''' Skipped while watermarking runs; otherwise it may ask for the latest version number and open
    ''' the NewVersion dialog modally when that number is higher than the one built into the code.
    ''' </summary>
    Private Sub LatestVersionCheck()
        If WaterMarkInProgress Then Exit Sub
        Try
            Dim rnd As Random = New Random
            Dim LastVersion As String

            ' Next(1, 100) returns 1 to 99, so the check runs on draws 1 to 33, 33 of 99 outcomes,
            ' about one call in three.
            If rnd.Next(1, 100) <= 33 Then
                Dim CheckUpdate As New Landaren.CheckUpdates
                LastVersion = CheckUpdate.GetLatestVersion("uMark Professional")
                ' Both sides go through GetVersionValue so the versions are compared as numbers
                ' rather than as strings.
                If GetVersionValue(LastVersion) > GetVersionValue("5.8") Then

                    Dim frm As New NewVersion
                    frm.ShowDialog()
                    frm = Nothing

                End If
            End If
            rnd = Nothing
        Catch

        End Try

    End Sub
#End Region

#Region "Tab Control"

    ''' <summary>
    ''' Lets the user choose several image files and adds each one through AddImageToList; the
    ''' folder last used is remembered under the current user's registry key.
    ''' </summary>
    Private Sub btnAddImages_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnAddImages.Click, mniAddImages.Click
        Try


            ' Clearing the flag lets AddImageToList show the free-mode limit message once during
            ' this batch, however many of the chosen files go over the limit.
            ImageAmountMsg = False
            Dim ofd As New OpenFileDialog
            ' Each filter is a "caption|patterns" pair joined with "|"; the first pair lists every
            ' supported extension together.
            ofd.Filter = "Images|*.jpg; *.jpeg; *.bmp; *.png; *.gif; *.tif; *.tiff"
            ofd.Filter &= "|BMP Images|*.bmp"
            ofd.Filter &= "|GIF Images|*.gif"
            ofd.Filter &= "|JPG Images|*.jpg; *.jpeg"
            ofd.Filter &= "|PNG Images|*.png"
            ofd.Filter &= "|TIFF Images|*.tif; *.tiff"
            ofd.Multiselect = True


            Dim SelectDirectory As String = GetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "LastImagesPath")

            ' Falls back to the Desktop when no folder is stored or the stored folder no longer
            ' exists.
            If Not String.IsNullOrEmpty(SelectDirectory) And Directory.Exists(SelectDirectory) Then
                ofd.InitialDirectory = SelectDirectory
            Else
                ofd.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            End If

            Dim LastImage As String = ""
            If ofd.ShowDialog = True Then
                For Each img As String In ofd.FileNames
                    AddImageToList(img)
                    LastImage = img
                Next

                ' Stores the folder of the last file in the selection as the next starting folder.
                SetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "LastImagesPath", Path.GetDirectoryName(LastImage))

                ' Selecting index 0 only when nothing is selected raises SelectionChanged, which
                ' loads the first image into the preview.
                If lstImages.HasItems And lstImages.SelectedIndex = -1 Then
                    lstImages.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Adds one image path to lstImages unless the path is already there, and makes sure
    ''' InputImageList has an entry for the image's folder.
    ''' </summary>
    Private Sub AddImageToList(ImgPath As String)

        Try

            Dim bImageAlreadyAdded As Boolean = False

            ' In free mode without registration the list stops at 50 entries. The check runs
            ' before each add, so the 51st and later files are dropped. Exit Sub inside the Try
            ' also skips the EnableDisableWaterMarkControls call at the end.
            If Not IsRegistered AndAlso Mode = "Free" AndAlso lstImages.Items.Count = 50 Then
                If Not ImageAmountMsg Then
                    ProFeatureLimitation(Phrases("195"))
                    ImageAmountMsg = True
                End If

                Exit Sub
            End If

            If lstImages.Items.Count > 0 Then

                ' Duplicates are found by exact string comparison against the label at child index
                ' 2 of each entry, so the same file written with different case or a different
                ' path form is added again.
                For intIdx = 0 To lstImages.Items.Count - 1
                    Dim stf As StackPanel
                    stf = lstImages.Items(intIdx).content

                    Dim strImagePath As String = CType(stf.Children(2), Label).Content

                    If strImagePath = ImgPath Then
                        bImageAlreadyAdded = True
                        Exit For
                    End If
                Next

            End If
            If Not bImageAlreadyAdded Then
                Dim Finder As New InputImageFinder
                CanvasPreview.Visibility = Windows.Visibility.Visible
                'create an image + label ListBoxItem for image preview list
                Dim stf As New StackPanel
                Dim img As New Controls.Image()
                Dim lbl As New Controls.Label()
                Dim chk As New CheckBox()
                Dim lsb As New ListBoxItem()

                stf.Orientation = Orientation.Horizontal
                Dim uri As New Uri("/uMark5;component/Images/uMark16.png", UriKind.Relative)
                lbl.Content = ImgPath
                img.Source = New BitmapImage(uri)
                img.Width = 16
                img.Height = 16
                lbl.Padding = New Thickness(0)
                lbl.Margin = New Thickness(4, 0, 0, 0)
                chk.Margin = New Thickness(2)
                chk.IsChecked = True
                AddHandler chk.Checked, AddressOf chkImage_Checked
                AddHandler chk.Unchecked, AddressOf chkImage_UnChecked
                ' Child order is checkbox, icon, path label; SetCurrentImage reads child 0 and the
                ' duplicate check and SelectionChanged read child 2, so changing this order breaks
                ' them.
                stf.Children.Add(chk)
                stf.Children.Add(img)
                stf.Children.Add(lbl)

                lsb.Content = stf
                AddHandler lsb.MouseDoubleClick, AddressOf ImageItem_MouseDoubleClick

                lstImages.Items.Add(lsb)

                ' Finder matches InputImage entries against this folder, so images from one folder
                ' share a single entry.
                Finder.ImageDirectory = Path.GetDirectoryName(ImgPath)

                ' An InputImage entry is added only when Finder finds none. The new entry gets the
                ' image's directory and an empty OutputDirectory.
                If IsNothing(InputImageList.Find(AddressOf Finder.Matches)) Then
                    Dim tmpInputImage As New InputImage
                    tmpInputImage.ImageDirectory = Finder.ImageDirectory
                    tmpInputImage.OutputDirectory = ""
                    InputImageList.Add(tmpInputImage)
                    tmpInputImage = Nothing
                End If
            End If
        Catch ex As Exception
            LogError(ex)
        End Try

        ' Runs after a normal add, after a duplicate and after a logged error, so the watermark
        ' controls follow the list's current state.
        EnableDisableWaterMarkControls()
    End Sub


    ''' <summary>
    ''' Creates a shape Watermark and edits it in the shared ShapeSettings dialog, then reads back
    ''' whatever object the dialog now holds.
    ''' </summary>
    Private Sub mniAddShape_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles mniAddShape.Click, mniAddShape2.Click
        ' When CheckToAddWatermark refuses, the user sees a message about a feature that needs a
        ' higher mode instead of the dialog.
        If CheckToAddWatermark() Then
            Dim WShape As New Watermark(WatermarkType.Shape)
            ShapeSettings.Instance.WShape = WShape
            ShapeSettings.Instance.Owner = Me
            ShapeSettings.Instance.ShowDialog()
            WShape = ShapeSettings.Instance.WShape

        Else
            ProFeatureLimitation(Phrases("196"))

        End If

    End Sub

    ''' <summary>
    ''' Delete removes the selected image through the same path as the menu command.
    ''' </summary>
    Private Sub lstImages_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles lstImages.KeyDown
        If e.Key = Input.Key.Delete Then
            RemoveSelectedImage()
        End If
    End Sub
    ''' <summary>
    ''' Turns the list position of the selected entry into a position among checked entries only and
    ''' stores it in CurrentImage.
    ''' </summary>
    Private Sub SetCurrentImage()
        Dim stf As StackPanel = lstImages.SelectedItem.content
        Dim chk As CheckBox = stf.Children(0)

        Dim CheckCounter As Integer = 0
        Dim ListIdx As Integer

        ' An unchecked selection is left out of the count. Example: entries checked, unchecked,
        ' checked. Selecting index 2 counts one unchecked entry in 0..2, giving 1. Selecting
        ' unchecked index 1 counts 0..0, finds none and also gives 1, which is the next checked
        ' image.
        If Not chk.IsChecked Then
            ListIdx = lstImages.SelectedIndex - 1
        Else
            ListIdx = lstImages.SelectedIndex
        End If

        For intIdx = 0 To ListIdx
            Dim stfNext As StackPanel
            stfNext = lstImages.Items(intIdx).content
            Dim chkNext As CheckBox = stfNext.Children(0)
            If Not chkNext.IsChecked Then
                CheckCounter += 1
            End If
        Next

        CurrentImage = lstImages.SelectedIndex - CheckCounter
    End Sub
    ''' <summary>
    ''' Updates the preview for the newly selected image; ignored while watermarking runs so the
    ''' preview is not changed under the running job.
    ''' </summary>
    Private Sub lstImages_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles lstImages.SelectionChanged

        If WaterMarkInProgress Then Exit Sub

        Try
            ' A SelectedIndex of -1 comes from clearing or removing the selection, and then there
            ' is nothing to show.
            If lstImages.SelectedIndex < 0 Then Exit Sub

            Dim stf As StackPanel = lstImages.SelectedItem.content

            SetCurrentImage()

            Dim strImagePath As String = CType(stf.Children(2), Label).Content

            If File.Exists(strImagePath) Then
                ' The path stored in Tag is what MakeFilterImage and the watermark dialogs use as
                ' the current preview file.
                imgPreview.Tag = strImagePath

                MakeFilterImage()


                ' The zoom and fullscreen buttons start out disabled and are turned on together
                ' when the first existing image is shown.
                If btnFitScreen.IsEnabled = False Then
                    btnFitScreen.IsEnabled = True
                    btnFullSize.IsEnabled = True
                    btnZoomIn.IsEnabled = True
                    btnZoomOut.IsEnabled = True
                    btnFullScreen.IsEnabled = True
                End If

                ' Keeps the zoom mode the user last chose, either actual size or fit to screen.
                If Not FitScreenMode Then
                    FullSize()
                Else
                    FitScreen()
                End If


            Else
                ' A file that has been moved or deleted since it was added is reported with its
                ' path, and the preview keeps the previous image.
                MsgBox(Phrases("293") & strImagePath)
            End If
        Catch ex As Exception
            LogError(ex)

        End Try

    End Sub

    Private Sub mniExit_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles mniExit.Click
        Application.Current.Shutdown()

    End Sub
#End Region

#Region "Menu"

    ''' <summary>
    ''' Opens the add-watermark menu directly above the button instead of at the mouse position.
    ''' </summary>
    Private Sub btnAddWatermark_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnAddWatermark.Click

        Try

            mnuAddWatermark.PlacementTarget = btnAddWatermark
            mnuAddWatermark.Placement = Controls.Primitives.PlacementMode.Top
            mnuAddWatermark.IsOpen = True
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Opens the watermark settings dialog for a text watermark and then passes the result to
    ''' RemoveEmptyWaterMarks.
    ''' </summary>
    Private Sub mniAddTextWatermark_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mniAddTextWatermark.Click, mniAddTextWaterMark2.Click
        Try

            If CheckToAddWatermark() Then
                Dim WMark As New Watermark(WatermarkType.Text)
                ' When the last watermark was also text, that object is reused with its label
                ' name, text and image path cleared, so its other settings carry into the new one;
                ' otherwise a fresh Watermark is edited.
                If PreviousWatermark IsNot Nothing Then
                    If PreviousWatermark.Type = WatermarkType.Text Then
                        PreviousWatermark.LabelName = Nothing
                        PreviousWatermark.Text = ""
                        PreviousWatermark.ImagePath = ""
                        WatermarkSettingsWindow.Instance.WMark = PreviousWatermark
                    Else
                        WatermarkSettingsWindow.Instance.WMark = WMark
                    End If
                Else
                    WatermarkSettingsWindow.Instance.WMark = WMark
                End If
                ' Reads the path that lstImages_SelectionChanged stored in imgPreview.Tag, so an
                ' image must have been previewed first; with no Tag, ToString throws and the Catch
                ' logs the error.
                PreviewImage = imgPreview.Tag.ToString
                ' The EXIF tags are loaded from PreviewImage, so it has to be set before this
                ' call.
                WatermarkSettingsWindow.Instance.LoadEXIFTags()
                WatermarkSettingsWindow.Instance.Owner = Me
                WatermarkSettingsWindow.Instance.ShowDialog()
                ' The dialog may swap the object, so the watermark is read back from the dialog
                ' instead of keeping the local reference.
                WMark = WatermarkSettingsWindow.Instance.WMark
                RemoveEmptyWaterMarks(WMark)
            Else
                ProFeatureLimitation(Phrases("196"))
            End If

        Catch ex As Exception
            LogError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the text watermark handler, for image watermarks, but it sets no preview path
    ''' and loads no EXIF tags before showing the dialog.
    ''' </summary>
    Private Sub mniAddImageWatermark_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles mniAddImageWatermark.Click, mniAddImageWaterMark2.Click
        Try

            If CheckToAddWatermark() Then
                Dim WMark As New Watermark(WatermarkType.Image)
                If PreviousWatermark IsNot Nothing Then
                    ' Reuse of PreviousWatermark happens only when its type is also Image; its
                    ' label name, text and image path are cleared so that only its other settings
                    ' carry over.
                    If PreviousWatermark.Type = WatermarkType.Image Then
                        PreviousWatermark.LabelName = Nothing
                        PreviousWatermark.Text = ""
                        PreviousWatermark.ImagePath = ""
                        WatermarkSettingsWindow.Instance.WMark = PreviousWatermark
                    Else
                        WatermarkSettingsWindow.Instance.WMark = WMark
                    End If
                Else
                    WatermarkSettingsWindow.Instance.WMark = WMark
                End If
                WatermarkSettingsWindow.Instance.Owner = Me
                WatermarkSettingsWindow.Instance.ShowDialog()
                WMark = WatermarkSettingsWindow.Instance.WMark

                RemoveEmptyWaterMarks(WMark)
            Else
                ProFeatureLimitation(Phrases("196"))
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

#End Region

End Class
