' Handles the main window's menu and toolbar commands: it adds and removes input images, edits and
' positions watermarks, opens dialogs and web pages, and checks for a newer version. Many controls
' share one enable and disable scheme, and the image list's item count decides whether watermark
' editing is available. GetPadding and GetWaterMarkPadding turn a position and two numeric offsets
' into padding XML. Dragging a watermark label needs three handlers run in order: Handle_MouseDown
' records the drag state in shared fields, and Handle_MouseUp clears it. Registry settings are
' read through GetRegValue.
Imports System.Runtime.InteropServices
Imports System.Windows.Xps.Packaging
Imports System.Windows.Xps
Imports System.Printing
Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Windows.Shell
Imports uMark5.EffectsHelper
Imports AForge.Imaging.Filters
Imports System.Linq

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Uses CreateSubKey, so reading a key that does not exist creates it. Any failure, such as
    ''' denied access, returns an empty string. A value that is missing may come back empty or as
    ''' Nothing, so callers should test the result with String.IsNullOrEmpty.
    ''' </summary>
    Public Function GetRegValue(ByVal HKey As RegistryKey, ByVal SubKey As String, ByVal ValueName As String) As String
        Try
            Using rk As RegistryKey = HKey.CreateSubKey(SubKey)
                Return CStr(rk.GetValue(ValueName))
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function


    Private Sub EnableDisableWaterMarkControls()
        ' The image count alone decides this. With no images, every watermark action is turned off
        ' and the outer canvas is hidden, so an overlay cannot be edited without a picture under
        ' it.
        If lstImages.Items.Count < 1 Then
            btnAddWatermark.IsEnabled = False 'WaterMark List (Outer List)
            btnDelete.IsEnabled = False
            btnSaveWatermark.IsEnabled = False
            btnMoveUp.IsEnabled = False
            btnMoveDown.IsEnabled = False 'WaterMark List (Outer List)
            btnStart.IsEnabled = False
            mniWatermark.IsEnabled = False
            lvWatermarks.ContextMenu.IsEnabled = False 'WaterMark List (Outer List)
            CanvasOuter.Visibility = Visibility.Hidden
        Else
            btnSaveWatermark.IsEnabled = True
            btnAddWatermark.IsEnabled = True 'WaterMark List (Outer List)
            btnDelete.IsEnabled = True
            btnMoveUp.IsEnabled = True
            btnMoveDown.IsEnabled = True 'WaterMark List (Outer List)
            btnStart.IsEnabled = True
            mniWatermark.IsEnabled = True
            lvWatermarks.ContextMenu.IsEnabled = True 'WaterMark List (Outer List)
            CanvasOuter.Visibility = Visibility.Visible
        End If
    End Sub

    Private Sub btnDeleteWaterMark_Click(sender As Object, e As RoutedEventArgs) Handles btnDeleteWaterMark.Click
        ' This button opens the remove-image menu, anchored above the button, rather than acting
        ' at once. The user then chooses between removing the selected image and removing all
        ' images.
        mnuRemoveImage.PlacementTarget = btnDeleteWaterMark
        mnuRemoveImage.Placement = Primitives.PlacementMode.Top
        mnuRemoveImage.IsOpen = True
    End Sub
    Private Sub RemoveSelectedImage()
        ' Does nothing when no image is selected.
        If Not lstImages.SelectedIndex = -1 Then
            Dim Selected As Integer
            Selected = lstImages.SelectedIndex
            lstImages.Items.RemoveAt(Selected)
            ' After removing an image, the previous one is selected. Removing index 3 selects
            ' index 2.
            If Selected > 0 Then
                lstImages.SelectedIndex = Selected - 1
            ElseIf Selected = lstImages.Items.Count And lstImages.Items.Count = 0 Then
                lstImages.SelectedIndex = -1
                imgPreview.Source = Nothing
                imgPreview.Tag = Nothing
                CanvasPreview.Visibility = Visibility.Hidden
                DisableViewControls()
            ElseIf Selected = 0 Then
                lstImages.SelectedIndex = Selected
            End If
            EnableDisableWaterMarkControls()
        End If
    End Sub

    ''' <summary>
    ''' Builds four padding XML elements from string offsets. Left-side and top-side positions pass
    ''' the values through unchanged. Right-column positions move the negated left offset into
    ''' PaddingRight. For example, TopRight with padleft "15" and padTop "10" gives Top 10, Bottom
    ''' 0, Left 0, Right -15.
    ''' </summary>
    Private Function GetPadding(ByVal Position As WatermarkPosition, ByVal padleft As String, ByVal padTop As String) As String
        Dim Padding As String = ""

        Select Case Position
            Case WatermarkPosition.TopLeft, WatermarkPosition.TopCenter, WatermarkPosition.MiddleLeft, WatermarkPosition.MiddleCenter
                Padding = "<PaddingTop>" + padTop + "</PaddingTop>" + vbCrLf +
                            "<PaddingBottom>0</PaddingBottom>" + vbCrLf +
                            "<PaddingLeft>" + padleft + "</PaddingLeft>" + vbCrLf +
                            "<PaddingRight>0</PaddingRight>"
            ' CInt throws on text that is not numeric, but only in the branches that negate a
            ' value.
            Case WatermarkPosition.TopRight, WatermarkPosition.MiddleRight
                Padding = "<PaddingTop>" + padTop + "</PaddingTop>" + vbCrLf +
                            "<PaddingBottom>0</PaddingBottom>" + vbCrLf +
                            "<PaddingLeft>0</PaddingLeft>" + vbCrLf +
                            "<PaddingRight>" + CStr(-1 * CInt(padleft)) + "</PaddingRight>"

            Case WatermarkPosition.BottomLeft, WatermarkPosition.BottomCenter
                Padding = "<PaddingTop>0</PaddingTop>" + vbCrLf +
                            "<PaddingBottom>" + padTop + "</PaddingBottom>" + vbCrLf +
                            "<PaddingLeft>" + padleft + "</PaddingLeft>" + vbCrLf +
                            "<PaddingRight>0</PaddingRight>"

            ' BottomRight negates both offsets. For example, padTop "10" and padleft "15" give
            ' Bottom -10 and Right -15. A position not listed in any case returns an empty string.
            Case WatermarkPosition.BottomRight

                Padding = "<PaddingTop>0</PaddingTop>" + vbCrLf +
                        "<PaddingBottom>" + CStr(-1 * CInt(padTop)) + "</PaddingBottom>" + vbCrLf +
                        "<PaddingLeft>0</PaddingLeft>" + vbCrLf +
                        "<PaddingRight>" + CStr(-1 * CInt(padleft)) + "</PaddingRight>"
        End Select
            Return Padding
    End Function

    ''' <summary>
    ''' Works like GetPadding but uses different multipliers for each column and row. Left and top
    ''' offsets are negated, and doubled for the center column and the middle row. For example,
    ''' MiddleCenter with padleft "20" and PadTop "10" gives Top -20, Left -40, and 0 for the other
    ''' two.
    ''' </summary>
    Private Function GetWaterMarkPadding(ByVal Position As WatermarkPosition, ByVal padleft As String, ByVal PadTop As String) As String
        Dim Padding As String = ""

        Select Case Position
            Case WatermarkPosition.TopLeft
                Padding = "<PaddingTop>" + CStr(-1 * CInt(PadTop)) + "</PaddingTop>" + vbCrLf +
                            "<PaddingBottom>0</PaddingBottom>" + vbCrLf +
                            "<PaddingLeft>" + CStr(-1 * CInt(padleft)) + "</PaddingLeft>" + vbCrLf +
                            "<PaddingRight>0</PaddingRight>"
            Case WatermarkPosition.TopCenter
                Padding = "<PaddingTop>" + CStr(-1 * CInt(PadTop)) + "</PaddingTop>" + vbCrLf +
                            "<PaddingBottom>0</PaddingBottom>" + vbCrLf +
                            "<PaddingLeft>" + CStr(-2 * CInt(padleft)) + "</PaddingLeft>" + vbCrLf +
                            "<PaddingRight>0</PaddingRight>"
            Case WatermarkPosition.TopRight
                Padding = "<PaddingTop>" + CStr(-1 * CInt(PadTop)) + "</PaddingTop>" + vbCrLf +
                          "<PaddingBottom>0</PaddingBottom>" + vbCrLf +
                          "<PaddingLeft>0</PaddingLeft>" + vbCrLf +
                          "<PaddingRight>" + CStr(-1 * CInt(padleft)) + "</PaddingRight>"
            Case WatermarkPosition.MiddleLeft
                Padding = "<PaddingTop>" + CStr(-2 * CInt(PadTop)) + "</PaddingTop>" + vbCrLf +
                            "<PaddingBottom>0</PaddingBottom>" + vbCrLf +
                            "<PaddingLeft>" + CStr(-1 * CInt(padleft)) + "</PaddingLeft>" + vbCrLf +
                            "<PaddingRight>0</PaddingRight>"
            Case WatermarkPosition.MiddleCenter
                Padding = "<PaddingTop>" + CStr(-2 * CInt(PadTop)) + "</PaddingTop>" + vbCrLf +
                           "<PaddingBottom>0</PaddingBottom>" + vbCrLf +
                           "<PaddingLeft>" + CStr(-2 * CInt(padleft)) + "</PaddingLeft>" + vbCrLf +
                           "<PaddingRight>0</PaddingRight>"
            ' MiddleRight and BottomRight pass padleft through unchanged into PaddingRight, unlike
            ' TopRight, which negates it.
            Case WatermarkPosition.MiddleRight
                Padding = "<PaddingTop>" + CStr(-2 * CInt(PadTop)) + "</PaddingTop>" + vbCrLf +
                           "<PaddingBottom>0</PaddingBottom>" + vbCrLf +
                           "<PaddingLeft>0</PaddingLeft>" + vbCrLf +
                           "<PaddingRight>" + padleft + "</PaddingRight>"
            ' Bottom-row positions copy PadTop unchanged into PaddingBottom.
            Case WatermarkPosition.BottomLeft
                Padding = "<PaddingTop>0</PaddingTop>" + vbCrLf +
                           "<PaddingBottom>" + PadTop + "</PaddingBottom>" + vbCrLf +
                           "<PaddingLeft>" + CStr(-1 * CInt(padleft)) + "</PaddingLeft>" + vbCrLf +
                           "<PaddingRight>0</PaddingRight>"
            Case WatermarkPosition.BottomCenter
                Padding = "<PaddingTop>0</PaddingTop>" + vbCrLf +
                          "<PaddingBottom>" + PadTop + "</PaddingBottom>" + vbCrLf +
                          "<PaddingLeft>" + CStr(-2 * CInt(padleft)) + "</PaddingLeft>" + vbCrLf +
                          "<PaddingRight>0</PaddingRight>"
            Case WatermarkPosition.BottomRight
                Padding = "<PaddingTop>0</PaddingTop>" + vbCrLf +
                            "<PaddingBottom>" + PadTop + "</PaddingBottom>" + vbCrLf +
                            "<PaddingLeft>0</PaddingLeft>" + vbCrLf +
                            "<PaddingRight>" + padleft + "</PaddingRight>"
        End Select

        Return Padding
    End Function


    Private Sub btnFullScreen_Click(sender As Object, e As RoutedEventArgs) Handles btnFullScreen.Click, mniFullScreen.Click

        ' Also runs for the full-screen menu item.
        Dim objImageViewWindow As New FullScreen
        Try
            DoEvents()

            ' Renders the outer canvas, including its watermarks, to a bitmap at the preview
            ' canvas's current on-screen size. What the user sees in full screen therefore matches
            ' the preview, not the source image's own pixel size.
            objImageViewWindow.FullScreenImage.Source = getImageFromControl(CanvasOuter, ".bmp", 90, "", CInt(CanvasPreview.ActualWidth), CInt(CanvasPreview.ActualHeight))
            objImageViewWindow.ShowDialog()
            ' Once the modal window closes, the earlier view mode is restored, Fit Screen or Full
            ' Size, so the preview layout is rebuilt.
            If FitScreenMode = False Then
                FullSize()
            Else
                FitScreen()
            End If
        Catch ex As Exception
            ' On failure, the full-screen window is closed if it is still active, a message is
            ' shown, and the view mode is restored as on success.
            If objImageViewWindow.IsActive = True Then
                objImageViewWindow.Close()
            End If
            MsgBox(Phrases("18"))
            If FitScreenMode = False Then
                FullSize()
            Else
                FitScreen()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sizes Viewbox1 to the image, shrinking it to the primary screen while keeping the aspect
    ''' ratio. For example, a 4000x2000 image on a 1920x1080 screen has ratio 2.0, above 1.78, so
    ''' the width becomes 1920, the height 960, and Stretch is set to Fill. An image that already
    ''' fits keeps its native size with no stretching. imgPreview.Source must be set before this is
    ''' called.
    ''' </summary>
    Private Sub SetHeightAndWidth()
        If (imgPreview.Source.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) _
           Or (imgPreview.Source.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) Then
            If (imgPreview.Source.Width / imgPreview.Source.Height) > (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) Then
                Viewbox1.Width = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
                Viewbox1.Height = Viewbox1.Width * imgPreview.Source.Height / imgPreview.Source.Width
            Else
                Viewbox1.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
                Viewbox1.Width = Viewbox1.Height * imgPreview.Source.Width / imgPreview.Source.Height
            End If
            Viewbox1.Stretch = Stretch.Fill
        Else
            Viewbox1.Width = imgPreview.Source.Width
            Viewbox1.Height = imgPreview.Source.Height
            Viewbox1.Stretch = Stretch.None
        End If
    End Sub

    Private Sub RemoveEmptyWaterMarks(ByVal wmrk As Watermark)
        ' Applies only to watermarks that have a label on the canvas. A Text or QRCode watermark
        ' whose text is blank after trimming is removed, so a watermark left with only spaces
        ' counts as empty.
        If wmrk.LabelName IsNot Nothing Then
            If (wmrk.Type = WatermarkType.Text) Or (wmrk.Type = WatermarkType.QRCode) Then
                If String.IsNullOrEmpty(wmrk.Text.Trim) Then
                    RemoveWaterMark(wmrk)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checking or unchecking the menu item adds or removes the shell context-menu entry at once.
    ''' </summary>
    Private Sub mniExplorerContext_Checked(sender As Object, e As RoutedEventArgs) Handles mniExplorerContext.Checked
        AddToExplorer()
    End Sub

    Private Sub mniExplorerContext_Unchecked(sender As Object, e As RoutedEventArgs) Handles mniExplorerContext.Unchecked
        RemoveFromExplorer()
    End Sub
    Public Sub AddImages(Images() As String)
        Try
            ' Resets the image-count message flag before each batch.
            ImageAmountMsg = False
            ' Restores and shows the window, because this entry point can be called while the
            ' window is minimized or hidden.
            If Me.WindowState = WindowState.Minimized Then
                Me.WindowState = WindowState.Normal
            End If
            Me.Show()

            ' Images are added in the order given. An exception stops the rest of the batch, and
            ' it is logged rather than shown to the user.
            For i As Integer = 0 To Images.Length - 1
                AddImageToList(Images(i))
            Next
            ' The first image is selected only when nothing was already selected, so an existing
            ' selection survives the batch.
            If lstImages.HasItems = True And lstImages.SelectedIndex = -1 Then
                lstImages.SelectedIndex = 0
            End If
            FitScreen()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub mnuImportSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuImportSettings.Click
        ImportOldSettings()
    End Sub

    Private Sub mniAbout_Click(sender As Object, e As RoutedEventArgs) Handles mniAbout.Click
        Dim AboutuMark As New About
        AboutuMark.ShowDialog()
    End Sub

    Private Sub mniRegister_Click(sender As Object, e As RoutedEventArgs) Handles mniRegister.Click
        Dim RegisterKey As New Key
        RegisterKey.ShowDialog()
        ' The Mode value is checked again after the key dialog closes, so the status label changes
        ' only when registration succeeded.
        If Mode = "Pro" Then
            lblVersionStatus.Content = Phrases("206")
        End If
    End Sub

    Private Sub mniSupport_Click(sender As Object, e As RoutedEventArgs) Handles mniSupport.Click
        ' Opens the support and tutorial web pages in the default browser.
        Process.Start("http://www.vendor.example/Contact.aspx?s=uMark")
    End Sub

    Private Sub mnuTips_Click(sender As Object, e As RoutedEventArgs) Handles mnuTips.Click
        Dim Tip As New Tips
        Tip.ShowDialog()
    End Sub

    Private Sub mniVideoTutorials_Click(sender As Object, e As RoutedEventArgs) Handles mniVideoTutorials.Click
        Process.Start("http://www.vendor.example/Products/umark/Videos.aspx")
    End Sub

    ''' <summary>
    ''' Locks almost every input and shows the wait cursor during long operations. EnableControls is
    ''' its mirror and should follow it. EnableControls turns the watermark buttons back on even
    ''' when the image list is empty, so EnableDisableWaterMarkControls may be needed afterwards.
    ''' </summary>
    Private Sub DisableControls()
        btnAddFolder.IsEnabled = False
        btnChkImages.IsEnabled = False
        btnAddWatermark.IsEnabled = False
        btnDelete.IsEnabled = False
        btnAddImages.IsEnabled = False
        btnDeleteWaterMark.IsEnabled = False
        btnFullSize.IsEnabled = False
        btnFitScreen.IsEnabled = False
        btnZoomIn.IsEnabled = False
        btnZoomOut.IsEnabled = False
        btnFullScreen.IsEnabled = False
        btnMoveUp.IsEnabled = False
        btnMoveDown.IsEnabled = False
        btnDelete.IsEnabled = False
        btnStart.IsEnabled = False
        btnSaveWatermark.IsEnabled = False
        Cursor = Cursors.Wait
        mniWatermark.IsEnabled = False
        mniFile.IsEnabled = False
        lvWatermarks.IsEnabled = False
        lstImages.ContextMenu.IsEnabled = False
        lvWatermarks.ContextMenu.IsEnabled = False
    End Sub

    Private Sub EnableControls()
        btnAddFolder.IsEnabled = True
        btnChkImages.IsEnabled = True
        btnAddWatermark.IsEnabled = True
        btnDelete.IsEnabled = True
        btnAddImages.IsEnabled = True
        btnDeleteWaterMark.IsEnabled = True
        btnFullSize.IsEnabled = True
        btnFitScreen.IsEnabled = True
        btnZoomIn.IsEnabled = True
        btnZoomOut.IsEnabled = True
        btnFullScreen.IsEnabled = True
        btnMoveUp.IsEnabled = True
        btnMoveDown.IsEnabled = True
        btnDelete.IsEnabled = True
        btnStart.IsEnabled = True
        btnSaveWatermark.IsEnabled = True
        Cursor = Cursors.Arrow
        mniWatermark.IsEnabled = True
        mniFile.IsEnabled = True
        lvWatermarks.IsEnabled = True
        lstImages.ContextMenu.IsEnabled = True
        lvWatermarks.ContextMenu.IsEnabled = True
    End Sub

    Private Sub mniRemoveAllWatermarks_Click(sender As Object, e As RoutedEventArgs) Handles mniRemoveAllWatermarks.Click
        RemoveAllWateMarks()
    End Sub

    Private Sub mniRemoveSelectedWaterMark_Click(sender As Object, e As RoutedEventArgs) Handles mniRemoveSelectedWaterMark.Click, mniRemoveSelectedWaterMark2.Click
        RemoveSelectedWatermark()
    End Sub

    Private Sub mniRemoveSelectedImage_Click(sender As Object, e As RoutedEventArgs) Handles mniRemoveSelectedImage.Click
        RemoveSelectedImage()
    End Sub

    Private Sub mniRemoveAllImages_Click(sender As Object, e As RoutedEventArgs) Handles mniRemoveAllImages.Click
        RemoveAllImages()
    End Sub

    ''' <summary>
    ''' Clears both the visible list and InputImageList so the two stay in step. The preview and its
    ''' path tag are then reset, and the dependent controls are turned off.
    ''' </summary>
    Private Sub RemoveAllImages()
        lstImages.Items.Clear()
        InputImageList.Clear()
        imgPreview.Source = Nothing
        imgPreview.Tag = Nothing
        CanvasPreview.Visibility = Visibility.Hidden
        EnableDisableWaterMarkControls()
        DisableViewControls()
    End Sub

    ''' <summary>
    ''' Turns off only the zoom, fit and full-screen buttons, which have no meaning without a
    ''' previewed image.
    ''' </summary>
    Private Sub DisableViewControls()
        btnFitScreen.IsEnabled = False
        btnFullSize.IsEnabled = False
        btnZoomIn.IsEnabled = False
        btnZoomOut.IsEnabled = False
        btnFullScreen.IsEnabled = False
    End Sub

    Private Sub mniRemoveSelectedWaterMarks_Click(sender As Object, e As RoutedEventArgs)
        RemoveSelectedWatermark()
    End Sub

    Private Sub mniHelpFile_Click(sender As Object, e As RoutedEventArgs) Handles mniHelpFile.Click
        ' The help file path is the application base folder plus Languages, the current Lang
        ' value, and the help file name, so Lang must match an existing language folder.
        Process.Start(AppDomain.CurrentDomain.BaseDirectory + "Languages\" + Lang + "\uMark.chm")
    End Sub

    Private Sub mnuCheckLatestVersion_Click(sender As Object, e As RoutedEventArgs) Handles mnuCheckLatestVersion.Click
        Dim CheckUpdate As New Landaren.CheckUpdates
        Try
            ' Any failure, in the lookup or in parsing the version text, goes to the catch block
            ' and shows the cannot-check message.
            Dim Version As String = CheckUpdate.GetLatestVersion("uMark Professional")
            ' Both versions are reduced to integers before comparing. For example, a result of
            ' "6.0" gives 600 and the built-in "5.8" gives 508, so the download prompt appears.
            If GetVersionValue(Version) > GetVersionValue("5.8") Then
                If MsgBox(Phrases("1"), MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Process.Start("http://www.vendor.example/Downloads.aspx")
                End If
            Else
                MsgBox(Phrases("28"), MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            MsgBox(Phrases("11"), MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Turns "major.minor" into major*100+minor. For example, "5.8" gives 508 and "6" gives 600. A
    ''' third part is ignored, and text that is not numeric makes CInt throw.
    ''' </summary>
    Private Function GetVersionValue(ByVal Str As String) As Integer
        Dim ver() As String = Str.Split(CChar("."))
        If ver.Length = 1 Then
            Return CInt(ver(0)) * 100
        End If
        Return CInt(ver(0)) * 100 + CInt(ver(1))
    End Function

    Private Sub mniFacebook_Click(sender As Object, e As RoutedEventArgs) Handles mniFacebook.Click
        ' Each social or blog link simply opens its page in the default browser.
        Process.Start("http://www.social.example/product-page")
    End Sub
    Private Sub imgFacebook_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles imgFacebook.MouseDown
        Process.Start("http://www.social.example/product-page")
    End Sub
    Private Sub imgBlog_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles imgBlog.MouseDown
        Process.Start("http://www.vendor.example/Products/uMark/Blog/")
    End Sub
    Private Sub imgTwitter_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles imgTwitter.MouseDown
        Process.Start("https://www.microblog.example/product-page")
    End Sub
    Private Sub imgGooglePlus_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles imgGooglePlus.MouseDown
        Process.Start("https://www.community.example/product-page/posts")
    End Sub

    Private Sub mniBlog_Click(sender As Object, e As RoutedEventArgs) Handles mniBlog.Click
        Process.Start("http://www.vendor.example/Products/uMark/Blog/")
    End Sub

    Private Sub ImageItem_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        ' The list item's Tag holds a message about that image. The message is shown as a warning
        ' on double-click only when it is not empty.
        Dim ToolTipText As String = CStr(CType(sender, ListBoxItem).Tag)
        If Not String.IsNullOrEmpty(ToolTipText) Then
            MsgBox(ToolTipText, MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' The language is set before any other setup runs.
        SetLanguage()
        Dim AutoRotateImages As String = GetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoRotate")
        ' Auto-rotate is on by default. A missing value, or "1", checks the item and writes "1"
        ' back, so the default is stored. Any other value leaves it unchecked.
        If String.IsNullOrEmpty(AutoRotateImages) Or AutoRotateImages = "1" Then
            mniAutoRotateImages.IsChecked = True
            SetRegValue(Registry.CurrentUser, "Software\Landaren\uMark 5", "AutoRotate", "1")
        Else
            mniAutoRotateImages.IsChecked = False
        End If

    End Sub

    Private Sub mniLanguage_Click(sender As Object, e As RoutedEventArgs) Handles mniLanguage.Click
        ' Language choice is blocked in Free mode.
        If Mode <> "Free" Then
            Dim SetLang As New SetLanguage
            SetLang.ShowDialog()
        Else
            ProFeatureLimitation("Language Selection is available only for Pro mode of uMark")
        End If
    End Sub

    Private Sub Handle_DoubleClick(sender As Object, e As MouseButtonEventArgs)
        Dim objLabel As Label = CType(sender, Label)
        ' imgPreview.Tag must hold the preview image path, because ToString is called on it.
        ' DoubleClickinProgress is set so other code can tell that this edit came from a
        ' double-click.
        PreviewImage = imgPreview.Tag.ToString
        DoubleClickinProgress = True
        Dim objSelectedWaterMark As Watermark = CType(objLabel.Tag, Watermark)
        ' The label's Tag carries its Watermark. The type chooses the single shared settings
        ' dialog: shape, QR code, or the general watermark dialog. QR code and text watermarks
        ' also load EXIF tags before opening, since their text can draw on the preview image's
        ' metadata.
        If objSelectedWaterMark.Type = WatermarkType.Shape Then
            ShapeSettings.Instance.WShape = objSelectedWaterMark
            ShapeSettings.Instance.Owner = Me
            ShapeSettings.Instance.ShowDialog()
        Else
            If objSelectedWaterMark.Type = WatermarkType.QRCode Then
                QRWindowSettings.Instance.WQRMark = objSelectedWaterMark
                QRWindowSettings.Instance.LoadEXIFTags()
                QRWindowSettings.Instance.Owner = Me
                QRWindowSettings.Instance.ShowDialog()
            Else
                WatermarkSettingsWindow.Instance.WMark = objSelectedWaterMark
                If objSelectedWaterMark.Type = WatermarkType.Text Then
                    PreviewImage = imgPreview.Tag.ToString
                    WatermarkSettingsWindow.Instance.LoadEXIFTags()
                End If
                WatermarkSettingsWindow.Instance.Owner = Me
                WatermarkSettingsWindow.Instance.ShowDialog()
            End If
        End If
        ' Marks the event handled so the double-click does not bubble to parent elements.
        e.Handled = True
    End Sub

    Private Sub Handle_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim objLabel As Label = CType(sender, Label)
        Dim objSelectedWaterMark As Watermark = CType(objLabel.Tag, Watermark)
        ' Dragging is allowed only for a watermark that tiles in neither direction. Tiled
        ' watermarks fill the image, so they have no single position to move.
        If objSelectedWaterMark.HorizontalTiling = False And objSelectedWaterMark.VerticalTiling = False Then
            ' Stores the click offset inside the label so the move can keep the label in the same
            ' spot under the pointer. Capturing the mouse makes the release reach Handle_MouseUp
            ' even if the pointer has left the label.
            OriginalLabelMousePos = e.GetPosition(objLabel)
            DragLabel = objLabel
            DragInProgress = True
            MoveFlag = False
            Mouse.Capture(objLabel)
        End If
    End Sub

    Private Sub mniAddBorder_Click(sender As Object, e As RoutedEventArgs) Handles mniAddBorder.Click, mniAddBorder2.Click
        ' The current photo effect goes into the shared effects dialog. Whatever the dialog holds
        ' after it closes is applied with AddEffects.
        EffectsSettings.Instance.PhotoEffect = PhotoEffect
        EffectsSettings.Instance.Owner = Me
        EffectsSettings.Instance.ShowDialog()
        AddEffects(EffectsSettings.Instance.PhotoEffect, True)

    End Sub

    Private Sub mniAddCopyRight_Click(sender As Object, e As RoutedEventArgs) Handles mniAddCopyRight.Click, mniAddCopyRight2.Click
        If CheckToAddWatermark() = True Then
            OpenCopyrightMetadata()
        Else
            ProFeatureLimitation(Phrases("196"))
        End If
    End Sub

    Private Sub OpenCopyrightMetadata()
        Dim CopyrightWindow As New CopyrightMetadata
        CopyrightWindow.Top = 30
        LoadCopyrightData()
        CopyrightWindow.CopyRightData = CopyrightData
        CopyrightWindow.ShowDialog()
        If CopyrightWindow.CopyRightData IsNot Nothing And CopyrightData Is Nothing Then
            'Create Copyright Item
            AddCopyrightData(CopyrightWindow.CopyRightData)
        End If
        CopyrightData = CopyrightWindow.CopyRightData
        ' The dialog's result replaces the stored data, and it is saved only when not Nothing.
        If CopyrightData IsNot Nothing Then
            SaveCopyrightData()
        End If
        CopyrightWindow.CopyRightData = Nothing
        CopyrightWindow = Nothing
    End Sub

    Private Sub AddCopyrightData(ByVal CopyrightData As CopyRight)
        Dim FilterCount As Integer = 0
        If SelectedFilter <> Filter.None Then
            FilterCount += 1
        End If
        Dim lvItem As New ListViewItem
        AddHandler lvItem.MouseDoubleClick, New MouseButtonEventHandler(AddressOf Copyright_DoubleClick)
        AddHandler lvItem.KeyDown, New KeyEventHandler(AddressOf Copyright_KeyDown)

        Dim objStack As New StackPanel()
        Dim objImage As New Image()
        Dim objLabel As New Label()

        objLabel.VerticalContentAlignment = VerticalAlignment.Center
        objStack.Orientation = Orientation.Horizontal
        Dim ImgSource As New Uri("/uMark5;component/Images/copyright.png", UriKind.Relative)
        objLabel.Content = "Copyright"
        objImage.Source = New BitmapImage(ImgSource)
        objImage.Width = 16
        objImage.Height = 16
        objLabel.Padding = New Thickness(0)
        objLabel.Margin = New Thickness(4, 0, 0, 0)


        Dim CbEnable As CheckBox = New CheckBox
        CbEnable.Margin = New Thickness(2)

        ' IsChecked is set before the Checked and Unchecked handlers are attached, so setting the
        ' starting state does not fire them.
        If CopyrightData.Enabled Then
            CbEnable.IsChecked = True
        Else
            CbEnable.IsChecked = False
        End If

        AddHandler CbEnable.Checked, AddressOf Copyright_Checked
        AddHandler CbEnable.Unchecked, AddressOf Copyright_UnChecked
        objStack.Children.Add(CbEnable)
        CbEnable = Nothing
        objStack.Children.Add(objImage)
        objImage = Nothing
        objStack.Children.Add(objLabel)
        objLabel = Nothing
        lvItem.Content = objStack
        objStack = Nothing
        lvWatermarks.Items.Insert(FilterCount, lvItem)
        lvItem = Nothing
    End Sub

    Private Sub RemoveAdorners()
        ' Starts at index 1, skipping the canvas's first child. Every later child is cast to
        ' Label, so any child of another type would throw.
        For iCtr As Integer = 1 To CanvasPreview.Children.Count - 1
            Dim objLabel As Label = CType(CanvasPreview.Children(iCtr), Label)
            Dim objWatermark As Watermark = CType(objLabel.Tag, Watermark)
            If Not objWatermark Is Nothing Then
                If objWatermark.Type <> WatermarkType.Text Then
                End If
            End If
        Next
    End Sub

    Private Sub Handle_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' The DragInProgress guard ensures that DragLabel is set before its mouse capture is
        ' released. Clearing both fields ends the drag that Handle_MouseDown began.
        If DragInProgress Then
            DragLabel.ReleaseMouseCapture()
            DragInProgress = False
            DragLabel = Nothing
        End If
    End Sub

End Class
