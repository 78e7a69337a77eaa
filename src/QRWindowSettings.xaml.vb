Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Globalization

''' <summary>
''' One shared editor for QR watermarks; unlike ShapeSettings it changes the watermark only when OK
''' is pressed, and its fields are refilled from WQRMark each time it becomes visible.
''' </summary>
Public Class QRWindowSettings
    Inherits Window

    ''' <summary>
    ''' The single instance the program shows; Window_Closing cancels every close, so this object is
    ''' reused for each edit.
    ''' </summary>
    Public Shared Instance As New QRWindowSettings
    ''' <summary>
    ''' The watermark being edited; it must be set before the window is shown, since the visibility
    ''' handler reads it and btnOK_Click writes it back.
    ''' </summary>
    Public WQRMark As Watermark

    ''' <summary>
    ''' Lists the tags of General.PreviewImage in lstTags, as the text watermark window does.
    ''' </summary>
    Public Sub LoadEXIFTags()
        ' Cleared outside the Try so that a file or metadata failure leaves an empty list rather
        ' than the tags of an earlier image.
        lstTags.Items.Clear()
        Try
            ' A fresh list, so the tags of a previous preview image are dropped before
            ' CaptureMetadata collects those of the current one.
            General.AllMetadataItems = New List(Of RawMetadataItem)
            Using ImageFile As New IO.FileStream(General.PreviewImage, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                ' With BitmapCacheOption.None the decoder reads from the stream on demand, so the
                ' metadata must be taken before the Using block disposes the file.
                Dim Decoder As BitmapDecoder = BitmapDecoder.Create(ImageFile, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.None)
                General.CaptureMetadata(Decoder.Frames(0).Metadata, "", 0)
            End Using
            ' The list is filled by the text watermark window's own filler, so both windows show
            ' the tags the same way.
            WatermarkSettingsWindow.Instance.FillExifTagList(lstTags)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SetLanguage()
    End Sub

    Private Sub SetLanguage()
        If Lang <> "en" Then
            Title = Phrases("508")
            lblText.Content = Phrases("509")
            lblTags.Content = Phrases("510")
            lblSize.Content = Phrases("511")
            rbPixels.Content = Phrases("512")
            rbPercent.Content = Phrases("513")
            lblTextColor.Content = Phrases("514")
            lblShadowColor.Content = Phrases("515")
            lblTransparency.Content = Phrases("488")
            btnOK.Content = Phrases("99")
            ShapeSettings.SetPositionLanguage(gbPosition, rbCustomPosition, lblLeft, lblTop, gbPadding, lblPaddingLeft, lblPaddingTop, lblPaddingRight, lblPaddingBottom)
        End If
    End Sub

    Private Sub Window_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' Runs only when the window becomes visible and has a watermark; hiding leaves the
        ' controls as they are.
        If Not CBool(e.NewValue) OrElse WQRMark Is Nothing Then Return
        Try
            With WQRMark
                txtText.Text = .Text
                ' A percentage is kept as a fraction of the image width (0.2) and shown as 20.
                rbPercent.IsChecked = .ResizeFormat = ResizeType.Precentage
                rbPixels.IsChecked = .ResizeFormat = ResizeType.Pixels
                ' Rounded to two decimals and written with the invariant culture, so the dot
                ' separator is one that Val reads back in btnOK_Click; 0.125 shows as 12.5.
                txtSize.Text = Math.Round(.ResizeWidth * If(.ResizeFormat = ResizeType.Precentage, 100, 1), 2).ToString(CultureInfo.InvariantCulture)
                btnTextColor.Background = New SolidColorBrush(.TextColor)
                btnShadowColor.Background = New SolidColorBrush(.ShadowColor)
                sldTransparency.Value = .Transparency
                If .Position = WatermarkPosition.Custom Then
                    rbCustomPosition.IsChecked = True
                Else
                    ' The preset radio buttons of ugPresets must follow WatermarkPosition order,
                    ' since the enum value is used as the child index: BottomCenter (7) checks the
                    ' eighth button.
                    CType(ugPresets.Children(.Position), RadioButton).IsChecked = True
                End If
                txtLeft.Text = CStr(.CustomPositionLeft)
                txtTop.Text = CStr(.CustomPositionTop)
                txtPaddingLeft.Text = CStr(.PaddingLeft)
                txtPaddingTop.Text = CStr(.PaddingTop)
                txtPaddingRight.Text = CStr(.PaddingRight)
                txtPaddingBottom.Text = CStr(.PaddingBottom)
            End With
            ' Padding can be edited only for a preset position; rbCustomPosition_Changed keeps
            ' this in step afterwards.
            gbPadding.IsEnabled = Not rbCustomPosition.IsChecked.Value
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub rbCustomPosition_Changed(sender As Object, e As RoutedEventArgs) Handles rbCustomPosition.Checked, rbCustomPosition.Unchecked
        gbPadding.IsEnabled = Not rbCustomPosition.IsChecked.Value
    End Sub

    Private Sub lstTags_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lstTags.MouseDoubleClick
        Dim Item As ListBoxItem = TryCast(lstTags.SelectedItem, ListBoxItem)
        ' Ignores a double-click with no selection, or on an item without a Tag, which holds the
        ' text to insert.
        If Item Is Nothing OrElse Item.Tag Is Nothing Then Return
        Dim Caret As Integer = txtText.CaretIndex
        ' The tag's text goes in at the caret and the caret moves past it: "Logo " with the caret
        ' at 5 and tag "ABC" becomes "Logo ABC" with the caret at 8.
        txtText.Text = txtText.Text.Insert(Caret, Item.Tag.ToString)
        txtText.CaretIndex = Caret + Item.Tag.ToString.Length
        txtText.Focus()
    End Sub

    Private Sub ColorButton_Click(sender As Object, e As RoutedEventArgs) Handles btnTextColor.Click, btnShadowColor.Click
        Try
            ' PickColor stores the chosen colour in the button's background, where btnOK_Click
            ' reads it.
            ShapeSettings.PickColor(CType(sender, Button))
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            With WQRMark
                .Text = txtText.Text
                .ResizeFormat = If(rbPercent.IsChecked.Value, ResizeType.Precentage, ResizeType.Pixels)
                ' Val reads a leading number with a dot decimal and gives 0 for non-numeric text;
                ' a percentage is turned back into a fraction, so 20 becomes 0.2, while pixels are
                ' kept as typed.
                .ResizeWidth = Val(txtSize.Text) / If(.ResizeFormat = ResizeType.Precentage, 100, 1)
                .TextColor = CType(btnTextColor.Background, SolidColorBrush).Color
                .ShadowColor = CType(btnShadowColor.Background, SolidColorBrush).Color
                .Transparency = CInt(sldTransparency.Value)
                ' Custom when no preset button is checked; the custom left and top below are saved
                ' either way.
                .Position = ShapeSettings.CheckedPosition(ugPresets)
                ' CInt rounds to the nearest whole number with halves to even, so 2.5 becomes 2
                ' and 3.5 becomes 4.
                .CustomPositionLeft = CInt(Val(txtLeft.Text))
                .CustomPositionTop = CInt(Val(txtTop.Text))
                .PaddingLeft = CInt(Val(txtPaddingLeft.Text))
                .PaddingTop = CInt(Val(txtPaddingTop.Text))
                .PaddingRight = CInt(Val(txtPaddingRight.Text))
                .PaddingBottom = CInt(Val(txtPaddingBottom.Text))
            End With
            ' A watermark with no LabelName is handed to AddWaterMarkItem as a new item; one that
            ' has a name only makes the main window redraw.
            If WQRMark.LabelName Is Nothing Then
                CType(Owner, MainWindow).AddWaterMarkItem(WQRMark, True)
            Else
                CType(Owner, MainWindow).RefreshWatermarks()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
        ' Outside the Try, so the window hides even when applying the values failed.
        Hide()
    End Sub

    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancelling the close keeps the shared Instance usable; it is only hidden.
        e.Cancel = True
        Hide()
    End Sub

End Class
