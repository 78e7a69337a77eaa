Imports System.Windows.Forms
Imports System.Drawing, System.Drawing.Drawing2D, System.Drawing.Imaging, System.Drawing.Printing
Imports System.Windows, System.Windows.Controls, System.Windows.Markup, System.Windows.Media.Effects, System.Windows.Media, System.Windows.Shapes
Imports Microsoft.Win32, Microsoft.Windows.Controls
Partial Public Class WatermarkSettingsWindow : Inherits Window

    ''' <summary>
    ''' The one shared window is reused every time, because Window_Closing only hides it; whoever
    ''' shows it sets WMark first and the Owner, which later code casts to MainWindow.
    ''' </summary>
    Public Shared Instance As New WatermarkSettingsWindow
    ''' <summary>
    ''' The watermark being edited. ShowValues copies it into the controls and WriteValues copies
    ''' the controls straight back into this same object, so nothing is buffered between the two.
    ''' </summary>
    Public WMark As Watermark
    ''' <summary>
    ''' True while ShowValues fills the controls, so their change events don't write back into WMark.
    ''' </summary>
    Private Loading As Boolean

    ''' <summary>
    ''' The position radio buttons in the order of WatermarkPosition (TopLeft … BottomRight, Custom).
    ''' </summary>
    Private Function PositionButtons() As System.Windows.Controls.RadioButton()
        ' The order must match WatermarkPosition. ShowValues indexes this array with .Position and
        ' WriteValues loops from 0 to WatermarkPosition.Custom, so a reordered entry would check
        ' and store the wrong position. A new array is built on each call.
        Return {rbPresetPositionTL, rbPresetPositionTC, rbPresetPositionTR, rbPresetPositionML, rbPresetPositionMC,
                rbPresetPositionMR, rbPresetPositionBL, rbPresetPositionBC, rbPresetPositionBR, rbCustomPosition}
    End Function

    Private Sub Window_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' Sorting by Source gives an alphabetical list of plain strings, so cmbFont.SelectedItem
        ' is a String, which WriteValues reads with CStr.
        Dim Names As New List(Of String)
        For Each f As System.Windows.Media.FontFamily In Fonts.SystemFontFamilies
            Names.Add(f.Source)
        Next
        Names.Sort()
        cmbFont.ItemsSource = Names
        SetLanguage()
    End Sub

    Private Sub SetLanguage()
        ' English keeps the texts set in the XAML; any other language replaces each caption with
        ' the Phrases entry under a fixed numeric key.
        If General.Lang <> "en" Then
            Title = Phrases("440") : lblText.Content = Phrases("441") : lblTags.Content = Phrases("442")
            lblFont.Content = Phrases("443") : lblFontSize.Content = Phrases("444") : chkRelative.Content = Phrases("445")
            chkBold.Content = Phrases("446") : chkItalic.Content = Phrases("447") : chkUnderline.Content = Phrases("448")
            chkStrikethrough.Content = Phrases("449") : lblColor.Content = Phrases("450") : chkShadow.Content = Phrases("451")
            lblDirection.Content = Phrases("452") : lblEffect.Content = Phrases("453")
            ' The effect combo items are expected in TextEffect order, and item i takes key 454 +
            ' i, so item 0 gets "454" and item 1 gets "455".
            For i As Integer = 0 To TextEffect.Emboss
                CType(cmbTextEffect.Items(i), ComboBoxItem).Content = Phrases(CStr(454 + i))
            Next
            lblThickness.Content = Phrases("457") : lblImageFile.Content = Phrases("458") : btnBrowse.Content = Phrases("54")
            chkTransparentColor.Content = Phrases("459") : chkResize.Content = Phrases("460")
            rbResizeWidth.Content = Phrases("461") : rbResizeHeight.Content = Phrases("462")
            CType(cmbResizeFormat.Items(0), ComboBoxItem).Content = Phrases("463")
            CType(cmbResizeFormat.Items(1), ComboBoxItem).Content = Phrases("464")
            chkAspectRatio.Content = Phrases("465") : lblTransparency.Content = Phrases("466") : lblRotation.Content = Phrases("467")
            gbPosition.Header = Phrases("468") : rbCustomPosition.Content = Phrases("469")
            lblLeft.Content = Phrases("470") : lblTop.Content = Phrases("471") : gbPadding.Header = Phrases("472")
            ' The padding labels reuse the Left and Top captions (470, 471), and both spacing
            ' labels below share key 478.
            lblPaddingLeft.Content = Phrases("470") : lblPaddingRight.Content = Phrases("473")
            lblPaddingTop.Content = Phrases("471") : lblPaddingBottom.Content = Phrases("474")
            gbTiling.Header = Phrases("475") : chkHTiling.Content = Phrases("476") : chkVTiling.Content = Phrases("477")
            lblHSpacing.Content = Phrases("478") : lblVSpacing.Content = Phrases("478") : btnOK.Content = Phrases("99")
        End If
    End Sub

    ''' <summary>
    ''' The shared instance is shown many times (Loaded fires only once), so the values are shown
    ''' each time the window becomes visible.
    ''' </summary>
    Private Sub Window_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        Try
            ' This runs only on the change to visible (NewValue True). Hiding does nothing, and an
            ' unset WMark leaves the controls as they were.
            If CBool(e.NewValue) AndAlso WMark IsNot Nothing Then ShowValues()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub ShowValues()
        ' Filling the controls below raises TextChanged and SelectionChanged, which call
        ' ApplyValues. With Loading set, those calls return before WriteValues could read
        ' half-filled controls back into WMark. The Finally clears the flag even when an
        ' assignment throws, so later edits are not silently ignored.
        Loading = True
        Try
            With WMark
                ' Every type other than Text shows the image panel instead of the text panel.
                pnlText.Visibility = If(.Type = WatermarkType.Text, Visibility.Visible, Visibility.Collapsed)
                pnlImage.Visibility = If(.Type = WatermarkType.Text, Visibility.Collapsed, Visibility.Visible)
                txtText.Text = .Text
                cmbFont.Text = .FontFamily
                txtFontSize.Text = .FontSize
                chkRelative.IsChecked = .IsRelative
                chkBold.IsChecked = .FontBold
                chkItalic.IsChecked = .FontItalic
                chkUnderline.IsChecked = .FontUnderline
                chkStrikethrough.IsChecked = .FontStrikethrough
                btnTextColor.Background = New SolidColorBrush(.TextColor)
                chkShadow.IsChecked = .Shadow
                btnShadowColor.Background = New SolidColorBrush(.ShadowColor)
                txtShadowDirection.Text = .ShadowDirection
                ' The combo indices are taken to equal the enum values, here and for
                ' cmbResizeFormat below.
                cmbTextEffect.SelectedIndex = .TextEffect
                btnOutlineColor.Background = New SolidColorBrush(.OutlineColor)
                txtOutlineThickness.Text = .OutlineThickness
                txtImagePath.Text = .ImagePath
                chkTransparentColor.IsChecked = .UseTransParentColor
                btnTransparentColor.Background = New SolidColorBrush(.TransparentColor)
                chkResize.IsChecked = .ResizeImage
                ' Both radio buttons are set so that exactly one of them ends up checked.
                rbResizeWidth.IsChecked = .ResizeByWidth
                rbResizeHeight.IsChecked = Not .ResizeByWidth
                cmbResizeFormat.SelectedIndex = .ResizeFormat
                ' A percentage is kept as a fraction (0.2 = 20 %), as the QR code default, and shown in percent.
                Dim f As Double = If(.ResizeFormat = ResizeType.Precentage, 100, 1)
                txtResizeWidth.Text = .ResizeWidth * f
                txtResizeHeight.Text = .ResizeHeight * f
                chkAspectRatio.IsChecked = .AspectRatio
                sldTransparency.Value = .Transparency
                sldRotation.Value = .Rotation
                ' Checking a button raises its Checked handler, which enables or disables the
                ' custom Left/Top fields and the padding box. The ApplyValues call inside that
                ' handler returns at once because Loading is still True.
                PositionButtons()(.Position).IsChecked = True
                txtLeft.Text = .CustomPositionLeft
                txtTop.Text = .CustomPositionTop
                txtPaddingLeft.Text = .PaddingLeft
                txtPaddingRight.Text = .PaddingRight
                txtPaddingTop.Text = .PaddingTop
                txtPaddingBottom.Text = .PaddingBottom
                chkHTiling.IsChecked = .HorizontalTiling
                txtHSpacing.Text = .HorizontalSpacing
                chkVTiling.IsChecked = .VerticalTiling
                txtVSpacing.Text = .VerticalSpacing
            End With
        Finally
            Loading = False
        End Try
    End Sub

    Private Sub WriteValues()
        ' This is the reverse of ShowValues. Text fields go through Val, which parses the leading
        ' number and yields 0 for text that doesn't start with one, so "12px" gives 12 and "abc"
        ' gives 0. CInt then rounds to even, so "12.5" becomes 12.
        With WMark
            .Text = txtText.Text
            ' A font picked from the list is the SelectedItem; a name typed into the editable
            ' combo is only in Text.
            .FontFamily = CStr(If(cmbFont.SelectedItem, cmbFont.Text))
            .FontSize = CInt(Val(txtFontSize.Text))
            .IsRelative = chkRelative.IsChecked
            .FontBold = chkBold.IsChecked
            .FontItalic = chkItalic.IsChecked
            .FontUnderline = chkUnderline.IsChecked
            .FontStrikethrough = chkStrikethrough.IsChecked
            .TextColor = CType(btnTextColor.Background, SolidColorBrush).Color
            .Shadow = chkShadow.IsChecked
            .ShadowColor = CType(btnShadowColor.Background, SolidColorBrush).Color
            .ShadowDirection = CInt(Val(txtShadowDirection.Text))
            ' An unselected combo has index -1, which is clamped to the first enum value.
            .TextEffect = CType(Math.Max(cmbTextEffect.SelectedIndex, 0), TextEffect)
            .OutlineColor = CType(btnOutlineColor.Background, SolidColorBrush).Color
            .OutlineThickness = CInt(Val(txtOutlineThickness.Text))
            .ImagePath = txtImagePath.Text
            .UseTransParentColor = chkTransparentColor.IsChecked
            .TransparentColor = CType(btnTransparentColor.Background, SolidColorBrush).Color
            .ResizeImage = chkResize.IsChecked
            .ResizeByWidth = rbResizeWidth.IsChecked
            ' ProportionalResize mirrors the width/height choice: 1 for width, 2 for height.
            .ProportionalResize = If(.ResizeByWidth, 1, 2)
            .ResizeFormat = CType(Math.Max(cmbResizeFormat.SelectedIndex, 0), ResizeType)
            ' This divides by the same factor ShowValues multiplied by, so the value round-trips.
            ' In Percentage mode, "20" typed is stored as 0.2; in any other mode, 20 stays 20.
            Dim f As Double = If(.ResizeFormat = ResizeType.Precentage, 100, 1)
            .ResizeWidth = Val(txtResizeWidth.Text) / f
            .ResizeHeight = Val(txtResizeHeight.Text) / f
            .AspectRatio = chkAspectRatio.IsChecked
            .Transparency = CInt(sldTransparency.Value)
            .Rotation = CInt(sldRotation.Value)
            ' Each button is tested in enum order. If none is checked, Position keeps its old
            ' value.
            For i As Integer = 0 To WatermarkPosition.Custom
                If PositionButtons()(i).IsChecked Then .Position = CType(i, WatermarkPosition)
            Next
            .CustomPositionLeft = CInt(Val(txtLeft.Text))
            .CustomPositionTop = CInt(Val(txtTop.Text))
            .PaddingLeft = CInt(Val(txtPaddingLeft.Text))
            .PaddingRight = CInt(Val(txtPaddingRight.Text))
            .PaddingTop = CInt(Val(txtPaddingTop.Text))
            .PaddingBottom = CInt(Val(txtPaddingBottom.Text))
            .HorizontalTiling = chkHTiling.IsChecked
            .HorizontalSpacing = CInt(Val(txtHSpacing.Text))
            .VerticalTiling = chkVTiling.IsChecked
            .VerticalSpacing = CInt(Val(txtVSpacing.Text))
        End With
    End Sub

    ''' <summary>
    ''' Shows a change in the preview at once when the watermark is already on it.
    ''' </summary>
    Private Sub ApplyValues()
        ' A watermark with no LabelName hasn't been added to the preview yet, so edits are not
        ' written back and nothing is refreshed. Its values reach WMark only when OK is pressed,
        ' and btnOK_Click then adds it.
        If Loading OrElse WMark Is Nothing OrElse WMark.LabelName Is Nothing Then Return
        WriteValues()
        ' Redraws the preview from the updated WMark.
        CType(Owner, MainWindow).RefreshWatermarks()
    End Sub

    ''' <summary>
    ''' Check boxes and radio buttons are wired through Click, which fires only on user action, so
    ''' setting IsChecked in ShowValues doesn't come through here.
    ''' </summary>
    Private Sub Values_Changed(sender As Object, e As RoutedEventArgs) Handles txtText.TextChanged, cmbFont.SelectionChanged,
            txtFontSize.TextChanged, chkRelative.Click, chkBold.Click, chkItalic.Click, chkUnderline.Click, chkStrikethrough.Click,
            chkShadow.Click, txtShadowDirection.TextChanged, cmbTextEffect.SelectionChanged, txtOutlineThickness.TextChanged,
            txtImagePath.TextChanged, chkTransparentColor.Click, chkResize.Click, rbResizeWidth.Click, rbResizeHeight.Click,
            txtResizeWidth.TextChanged, txtResizeHeight.TextChanged, cmbResizeFormat.SelectionChanged, chkAspectRatio.Click,
            sldTransparency.ValueChanged, sldRotation.ValueChanged, txtLeft.TextChanged, txtTop.TextChanged,
            txtPaddingLeft.TextChanged, txtPaddingRight.TextChanged, txtPaddingTop.TextChanged, txtPaddingBottom.TextChanged,
            chkHTiling.Click, txtHSpacing.TextChanged, chkVTiling.Click, txtVSpacing.TextChanged
        Try
            ApplyValues()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub rbCustomPosition_Checked(sender As Object, e As RoutedEventArgs) Handles rbCustomPosition.Checked
        Try
            ' A custom position uses the Left/Top fields and disables the padding box; the preset
            ' handler below does the reverse.
            lblLeft.IsEnabled = True : txtLeft.IsEnabled = True : lblTop.IsEnabled = True : txtTop.IsEnabled = True
            gbPadding.IsEnabled = False
            ApplyValues()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub rbPresetPosition_Checked(sender As Object, e As RoutedEventArgs) Handles rbPresetPositionTL.Checked, rbPresetPositionTC.Checked,
            rbPresetPositionTR.Checked, rbPresetPositionML.Checked, rbPresetPositionMC.Checked, rbPresetPositionMR.Checked,
            rbPresetPositionBL.Checked, rbPresetPositionBC.Checked, rbPresetPositionBR.Checked
        Try
            lblLeft.IsEnabled = False : txtLeft.IsEnabled = False : lblTop.IsEnabled = False : txtTop.IsEnabled = False
            gbPadding.IsEnabled = True
            ApplyValues()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The colour buttons show their colour as Background; WriteValues reads it from there.
    ''' </summary>
    Private Sub btnColor_Click(sender As Object, e As RoutedEventArgs) Handles btnTextColor.Click, btnShadowColor.Click, btnOutlineColor.Click, btnTransparentColor.Click
        Try
            ' ApplyValues runs only when PickColor returns True. WriteValues then reads the colour
            ' from the button's Background.
            If ShapeSettings.PickColor(CType(sender, System.Windows.Controls.Button)) Then ApplyValues()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As RoutedEventArgs) Handles btnBrowse.Click
        Try
            ' The filter caption comes from Phrases; the pattern lists the accepted image
            ' extensions.
            Dim dlg As New Microsoft.Win32.OpenFileDialog With {.Filter = Phrases("479") & "|*.png;*.jpg;*.jpeg;*.bmp;*.gif;*.tif;*.tiff"}
            ' Setting the path raises txtImagePath.TextChanged, so an already-placed watermark
            ' updates through Values_Changed.
            If dlg.ShowDialog(Me) = True Then txtImagePath.Text = dlg.FileName
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' The values are always written first. A new watermark (no LabelName) is then added to
            ' the owner; an existing one is only redrawn.
            WriteValues()
            If WMark.LabelName Is Nothing Then
                CType(Owner, MainWindow).AddWaterMarkItem(WMark, True)
            Else
                CType(Owner, MainWindow).RefreshWatermarks()
            End If
            Hide()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancelling the close and hiding keeps the shared Instance alive, because a closed WPF
        ' window can't be shown again.
        e.Cancel = True
        Hide()
    End Sub

    Private Sub lstTags_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles lstTags.MouseDoubleClick
        Try
            Dim item As ListBoxItem = TryCast(lstTags.SelectedItem, ListBoxItem)
            If item Is Nothing Then Return
            ' Tag holds the token built in FillExifTagList, such as "[IPTC:City]".
            Dim Token As String = item.Tag.ToString
            Dim i As Integer = txtText.CaretIndex
            ' The token is inserted at the caret, not appended. With the caret at 5, "[IPTC:City]"
            ' (11 characters) goes in at 5 and the caret moves to 16, just after it. The text
            ' change then runs ApplyValues like any other edit.
            txtText.Text = txtText.Text.Insert(i, Token)
            txtText.CaretIndex = i + Token.Length
            txtText.Focus()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the metadata of General.PreviewImage into AllMetadataItems and lists its tags.
    ''' </summary>
    Public Sub LoadEXIFTags()
        Try
            ' The list is replaced before reading, so a failed read leaves it empty rather than
            ' holding the previous picture's items.
            AllMetadataItems = New List(Of RawMetadataItem)
            ' The file is opened read-only with FileShare.Read, so other readers of the same image
            ' are not blocked. Only the first frame's metadata is captured, inside the Using while
            ' the stream is still open.
            Using fs As New IO.FileStream(PreviewImage, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                Dim Decoder As System.Windows.Media.Imaging.BitmapDecoder = System.Windows.Media.Imaging.BitmapDecoder.Create(fs,
                    System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat, System.Windows.Media.Imaging.BitmapCacheOption.None)
                CaptureMetadata(Decoder.Frames(0).Metadata, "", 0)
            End Using
        Catch ex As Exception
            ' A picture whose metadata can't be read simply lists no EXIF tags.
        End Try
        ' This call is outside the Try, so the list is rebuilt even when reading fails; the IPTC
        ' entries then still appear.
        FillExifTagList(lstTags)
    End Sub

    ''' <summary>
    ''' Lists the EXIF tags captured in AllMetadataItems that GetEXIFValue reads (main IFD below 1000, EXIF
    ''' sub-IFD from 1000 on) and the IPTC fields of PreviewImage: Content "Name: value" with the value that
    ''' the watermark prints, Tag the token ([EXIF:id] or [IPTC:name]) that RefreshWatermarks replaces per image.
    ''' </summary>
    Friend Sub FillExifTagList(ByVal Target As System.Windows.Controls.ItemsControl)
        ' Clearing first keeps repeated calls from duplicating entries.
        Target.Items.Clear()
        ' The tag-name table is built on first use only.
        If ExifTags Is Nothing Then InitializeExifTags()
        If AllMetadataItems IsNot Nothing Then
            For Each item As RawMetadataItem In AllMetadataItems
                ' The location must be a direct IFD entry, with an optional exif/ step.
                ' "/app1/ifd/exif/{ushort=1500}" gives group 1 "exif/" and group 2 "1500";
                ' "/app1/ifd/{ushort=1500}" gives only group 2.
                Dim m = System.Text.RegularExpressions.Regex.Match(item.location, "^/app1/ifd/(exif/)?\{ushort=(\d+)\}$")
                ' Nested metadata blocks and blobs are containers, not single values, so they are
                ' skipped along with empty items.
                If Not m.Success OrElse item.value Is Nothing OrElse TypeOf item.value Is System.Windows.Media.Imaging.BitmapMetadata _
                    OrElse TypeOf item.value Is System.Windows.Media.Imaging.BitmapMetadataBlob Then Continue For
                Dim id As Integer = CInt(m.Groups(2).Value)
                ' A known id is kept only when its place matches its range. An id of 1000 or more
                ' must come from the exif sub-IFD, and a lower id from the main IFD.
                If Not ExifTags.ContainsKey(id) OrElse m.Groups(1).Success <> (id >= 1000) Then Continue For
                ' The shown value is decoded again from PreviewImage by GetDecodedEXIFValue, not
                ' taken from item.value.
                Target.Items.Add(New ListBoxItem With {.Content = ExifTags(id) & ": " & GetDecodedEXIFValue(CStr(id), PreviewImage), .Tag = "[EXIF:" & id & "]"})
            Next
        End If
        ' These eight IPTC fields are always listed, even when the picture has no value for them.
        For Each Name As String In {"By-line", "Copyright Notice", "Caption", "Headline", "Keywords", "City", "Country/Primary Location Name", "Date Created"}
            Dim Value As String = ""
            Try
                ' A field that can't be read is listed with an empty value.
                Value = GetIPTCValue(Name, PreviewImage, "")
            Catch ex As Exception
            End Try
            Target.Items.Add(New ListBoxItem With {.Content = Name & ": " & Value, .Tag = "[IPTC:" & Name & "]"})
        Next
    End Sub

End Class
