Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Names the watermark and adds its preview label and its list row. IsNew is True when a
    ''' settings window adds a watermark from its OK: the row is selected, the preview is refreshed
    ''' and a copy is kept as PreviousWatermark (the add handlers clear that copy's text, so it must
    ''' not be the listed watermark). LoadSetting passes False and refreshes once at its end.
    ''' </summary>
    Friend Sub AddWaterMarkItem(ByVal WMark As Watermark, ByVal IsNew As Boolean)
        If WMark.Type = WatermarkType.Shape Then
            ShapeCount += 1
            WMark.LabelName = "Shape" & ShapeCount
        Else
            WMarkCount += 1
            WMark.LabelName = "WaterMark" & WMarkCount
        End If
        Dim objLabel As New Label With {.Name = WMark.LabelName, .Tag = WMark, .Padding = New Thickness(0), .Background = Brushes.Transparent}
        AddHandler objLabel.MouseLeftButtonDown, AddressOf Handle_MouseDown
        AddHandler objLabel.MouseLeftButtonUp, AddressOf Handle_MouseUp
        AddHandler objLabel.MouseDoubleClick, AddressOf Handle_DoubleClick
        AddHandler objLabel.MouseMove, AddressOf Handle_MouseMove
        CanvasPreview.Children.Add(objLabel)

        Dim CbEnable As New CheckBox With {.Margin = New Thickness(2), .IsChecked = WMark.IsEnabled, .Tag = WMark}
        AddHandler CbEnable.Checked, AddressOf WaterMark_CheckChanged
        AddHandler CbEnable.Unchecked, AddressOf WaterMark_CheckChanged
        Dim objStack As New StackPanel With {.Orientation = Orientation.Horizontal}
        objStack.Children.Add(CbEnable)
        objStack.Children.Add(New Image With {.Width = 16, .Height = 16, .Source = New BitmapImage(New Uri("/uMark5;component/Images/" & {"text", "image", "shape", "qrcode"}(CInt(WMark.Type)) & ".png", UriKind.Relative))})
        objStack.Children.Add(New Label With {.Content = RowText(WMark), .Padding = New Thickness(0), .Margin = New Thickness(4, 0, 0, 0), .VerticalContentAlignment = VerticalAlignment.Center})
        Dim lvItem As New ListViewItem With {.Content = objStack, .Tag = WMark}
        lvWatermarks.Items.Add(lvItem)
        If IsNew Then
            PreviousWatermark = WMark.Clone()
            lvWatermarks.SelectedItem = lvItem
            RefreshWatermarks()
        End If
    End Sub

    Private Function FindLabel(ByVal Name As String) As Label
        For Each objChild As UIElement In CanvasPreview.Children
            If TypeOf objChild Is Label AndAlso CType(objChild, Label).Name = Name Then Return CType(objChild, Label)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Lays out every label of CanvasPreview for the image on show, in image pixels, so that the
    ''' rendered control is the saved image. CanvasPreview is the picture plus ImageBorder's border;
    ''' the watermarks cover the picture only, or the borders too when
    ''' PhotoEffect.ApplyWatermarkOnBorder. The free edition's TrialWatermark label is drawn here
    ''' too, on top of the others.
    ''' </summary>
    Friend Sub RefreshWatermarks()
        Try
            For Each lvItem As ListViewItem In lvWatermarks.Items
                If TypeOf lvItem.Tag Is Watermark Then CType(CType(lvItem.Content, StackPanel).Children(2), Label).Content = RowText(CType(lvItem.Tag, Watermark))
            Next
            If imgPreview.Source Is Nothing Or ImageActualWidth <= 0 Or ImageActualHeight <= 0 Then Exit Sub
            ' A fixed size keeps labels that reach past the picture from growing the canvas.
            Dim Border As Thickness = ImageBorder.BorderThickness
            Dim Room As Thickness = ImageBorder.Margin
            CanvasPreview.Width = ImageActualWidth + Border.Left + Border.Right + Room.Left + Room.Right
            CanvasPreview.Height = ImageActualHeight + Border.Top + Border.Bottom + Room.Top + Room.Bottom
            Dim Area As Thickness = WatermarkArea()
            Dim LongerSide As Double = Math.Max(ImageActualWidth, ImageActualHeight)
            For Each objChild As UIElement In CanvasPreview.Children
                Dim objLabel As Label = TryCast(objChild, Label)
                If objLabel Is Nothing Then Continue For
                Try
                    Dim WMark As Watermark = TryCast(objLabel.Tag, Watermark)
                    If objLabel.Name = "TrialWatermark" Then
                        WMark = New Watermark(WatermarkType.Text) With {.Text = Phrases("420"), .FontSize = 2, .Position = WatermarkPosition.BottomRight, .IsEnabled = (Main.Mode = "Free"),
                                                                        .PaddingRight = CInt(LongerSide / 100), .PaddingBottom = CInt(LongerSide / 100)}
                        objLabel.IsHitTestVisible = False
                        Panel.SetZIndex(objLabel, 1)
                    End If
                    If WMark Is Nothing Then Continue For
                    objLabel.Visibility = If(WMark.IsEnabled, Visibility.Visible, Visibility.Collapsed)
                    If Not WMark.IsEnabled Then Continue For

                    Dim Content As FrameworkElement = WatermarkContent(WMark, LongerSide)
                    If Content IsNot Nothing Then
                        Content.LayoutTransform = New RotateTransform(WMark.Rotation)
                        If WMark.HorizontalTiling Or WMark.VerticalTiling Then
                            Content = TiledContent(Content, WMark, CanvasPreview.Width - Area.Left - Area.Right, CanvasPreview.Height - Area.Top - Area.Bottom)
                        End If
                    End If
                    objLabel.Content = Content
                    objLabel.Opacity = 1 - WMark.Transparency / 100
                    Dim Depth As Double = Math.Max(2, LongerSide / 400)
                    objLabel.Effect = If(WMark.Type = WatermarkType.Text And WMark.Shadow, New DropShadowEffect With {.Color = WMark.ShadowColor, .Direction = WMark.ShadowDirection, .ShadowDepth = Depth, .BlurRadius = Depth}, Nothing)
                    PlaceLabel(objLabel, WMark)
                Catch ex As Exception
                    LogError(ex)
                End Try
            Next
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The margins of the watermark area inside CanvasPreview: the shadow's room around the borders,
    ''' and the border thickness too unless the watermarks may cover the borders.
    ''' </summary>
    Private Function WatermarkArea() As Thickness
        Dim Room As Thickness = ImageBorder.Margin
        If PhotoEffect.ApplyWatermarkOnBorder Then Return Room
        Dim Border As Thickness = ImageBorder.BorderThickness
        Return New Thickness(Room.Left + Border.Left, Room.Top + Border.Top, Room.Right + Border.Right, Room.Bottom + Border.Bottom)
    End Function

    ''' <summary>
    ''' The nine presets run row by row (Top, Middle, Bottom times Left, Center, Right) as the
    ''' alignments do; padding becomes the margins. Custom is Left / Top in image pixels from the
    ''' area's corner. A tiled direction spans the whole area.
    ''' </summary>
    Private Sub PlaceLabel(ByVal objLabel As Label, ByVal WMark As Watermark)
        Dim Area As Thickness = WatermarkArea()
        If WMark.Position = WatermarkPosition.Custom Then
            objLabel.HorizontalAlignment = HorizontalAlignment.Left
            objLabel.VerticalAlignment = VerticalAlignment.Top
            objLabel.Margin = New Thickness(Area.Left + WMark.CustomPositionLeft, Area.Top + WMark.CustomPositionTop, 0, 0)
        Else
            objLabel.HorizontalAlignment = CType(CInt(WMark.Position) Mod 3, HorizontalAlignment)
            objLabel.VerticalAlignment = CType(CInt(WMark.Position) \ 3, VerticalAlignment)
            objLabel.Margin = New Thickness(Area.Left + WMark.PaddingLeft, Area.Top + WMark.PaddingTop, Area.Right + WMark.PaddingRight, Area.Bottom + WMark.PaddingBottom)
        End If
        If WMark.HorizontalTiling Then
            objLabel.HorizontalAlignment = HorizontalAlignment.Left
            objLabel.Margin = New Thickness(Area.Left, objLabel.Margin.Top, 0, objLabel.Margin.Bottom)
        End If
        If WMark.VerticalTiling Then
            objLabel.VerticalAlignment = VerticalAlignment.Top
            objLabel.Margin = New Thickness(objLabel.Margin.Left, Area.Top, objLabel.Margin.Right, 0)
        End If
    End Sub

    ''' <summary>
    ''' The drawing of one watermark at its size in image pixels, or Nothing when there is nothing to
    ''' draw. Text size: FontSize percent of the image's longer side when IsRelative, else points.
    ''' Image size (when ResizeImage): ResizeWidth when ResizeByWidth, else ResizeHeight (pixels, or percent of the
    ''' image's width / height by ResizeFormat), the other side by the ratio when AspectRatio; 0 is
    ''' the natural size. QR code: a square of ResizeWidth, read the same way.
    ''' </summary>
    Private Function WatermarkContent(ByVal WMark As Watermark, ByVal LongerSide As Double) As FrameworkElement
        Select Case WMark.Type
            Case WatermarkType.Text
                Dim Text As String = ReplaceTags(WMark.Text)
                If Text = "" Then Return Nothing
                Dim FontPixels As Double = If(WMark.IsRelative, WMark.FontSize * LongerSide / 100, WMark.FontSize * 96 / 72)
                Dim objTypeface As New Typeface(New FontFamily(WMark.FontFamily), If(WMark.FontItalic, FontStyles.Italic, FontStyles.Normal), If(WMark.FontBold, FontWeights.Bold, FontWeights.Normal), FontStretches.Normal)
                Dim objText As New FormattedText(Text, Globalization.CultureInfo.CurrentUICulture, FlowDirection.LeftToRight, objTypeface, Math.Max(1, FontPixels), Brushes.Black, 1.0)
                ' Lines align within the widest line.
                objText.MaxTextWidth = objText.WidthIncludingTrailingWhitespace + 1
                objText.TextAlignment = WMark.TextAlign
                Dim Decorations As New TextDecorationCollection
                If WMark.FontUnderline Then Decorations.Add(TextDecorations.Underline)
                If WMark.FontStrikethrough Then Decorations.Add(TextDecorations.Strikethrough)
                objText.SetTextDecorations(Decorations)
                Dim Outline As Double = If(WMark.TextEffect = TextEffect.Outline, WMark.OutlineThickness, 0)
                Dim TextPath As New Path With {.Data = objText.BuildGeometry(New Point(Outline, Outline)), .Fill = New SolidColorBrush(WMark.TextColor)}
                If Outline > 0 Then
                    TextPath.Stroke = New SolidColorBrush(WMark.OutlineColor)
                    TextPath.StrokeThickness = Outline
                ElseIf WMark.TextEffect = TextEffect.Emboss Then
                    TextPath.Effect = New DropShadowEffect With {.Color = Colors.White, .Direction = 135, .ShadowDepth = Math.Max(1, FontPixels / 30), .BlurRadius = 0, .Opacity = 0.7}
                End If
                Return TextPath

            Case WatermarkType.Image
                If String.IsNullOrEmpty(WMark.ImagePath) OrElse Not IO.File.Exists(WMark.ImagePath) Then Return Nothing
                Dim Source As BitmapSource
                Using Logo As New System.Drawing.Bitmap(WMark.ImagePath), Stream As New IO.MemoryStream
                    If WMark.UseTransParentColor Then Logo.MakeTransparent(System.Drawing.Color.FromArgb(WMark.TransparentColor.R, WMark.TransparentColor.G, WMark.TransparentColor.B))
                    Logo.Save(Stream, System.Drawing.Imaging.ImageFormat.Png)
                    Stream.Position = 0
                    Source = BitmapFrame.Create(Stream, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                End Using
                Dim W As Double = If(WMark.ResizeImage, ResizeLength(WMark.ResizeWidth, WMark.ResizeFormat, ImageActualWidth), 0)
                Dim H As Double = If(WMark.ResizeImage, ResizeLength(WMark.ResizeHeight, WMark.ResizeFormat, ImageActualHeight), 0)
                If WMark.ResizeByWidth Then
                    If W <= 0 Then W = Source.PixelWidth
                    If WMark.AspectRatio Or H <= 0 Then H = W * Source.PixelHeight / Source.PixelWidth
                Else
                    If H <= 0 Then H = Source.PixelHeight
                    If WMark.AspectRatio Or W <= 0 Then W = H * Source.PixelWidth / Source.PixelHeight
                End If
                Return New Image With {.Source = Source, .Width = W, .Height = H, .Stretch = Stretch.Fill}

            Case WatermarkType.Shape
                Dim Fill As Brush = New SolidColorBrush(WMark.SolidColor)
                If WMark.IsGradient Then
                    Select Case WMark.GradientType
                        Case WatermarkFill.Horizontal : Fill = New LinearGradientBrush(WMark.FirstColor, WMark.SecondColor, New Point(0, 0), New Point(1, 0))
                        Case WatermarkFill.Diagonal : Fill = New LinearGradientBrush(WMark.FirstColor, WMark.SecondColor, New Point(0, 0), New Point(1, 1))
                        Case WatermarkFill.ReverseDiagonal : Fill = New LinearGradientBrush(WMark.FirstColor, WMark.SecondColor, New Point(1, 0), New Point(0, 1))
                        Case WatermarkFill.Radial : Fill = New RadialGradientBrush(WMark.FirstColor, WMark.SecondColor)
                        Case Else : Fill = New LinearGradientBrush(WMark.FirstColor, WMark.SecondColor, New Point(0, 0), New Point(0, 1))
                    End Select
                End If
                Dim Figure As Shape
                Select Case WMark.ShapeType
                    Case WatermarkShapeType.Rectangle : Figure = New Rectangle
                    Case WatermarkShapeType.Ellipse : Figure = New Ellipse
                    Case Else
                        ' Polygon: Sides corners; Star: Sides points. Stretch fits them to the size.
                        Dim Corners As New PointCollection
                        Dim Star As Boolean = WMark.ShapeType = WatermarkShapeType.Star
                        Dim Count As Integer = Math.Max(3, WMark.Sides) * If(Star, 2, 1)
                        For i As Integer = 0 To Count - 1
                            Dim Angle As Double = Math.PI * (2 * i / Count - 0.5)
                            Dim Radius As Double = If(Star And i Mod 2 = 1, 0.45, 1)
                            Corners.Add(New Point(Radius * Math.Cos(Angle), Radius * Math.Sin(Angle)))
                        Next
                        Figure = New Polygon With {.Points = Corners, .Stretch = Stretch.Fill}
                End Select
                Figure.Width = WMark.Width
                Figure.Height = WMark.Height
                Figure.Fill = Fill
                Return Figure

            Case WatermarkType.QRCode
                Dim Text As String = ReplaceTags(WMark.Text)
                If Text = "" Then Return Nothing
                Dim Dark As Color = WMark.TextColor, Light As Color = WMark.ShadowColor
                Dim Code As New QRCoder.PngByteQRCode(New QRCoder.QRCodeGenerator().CreateQrCode(Text, QRCoder.QRCodeGenerator.ECCLevel.Q))
                Dim Source As BitmapSource = BitmapFrame.Create(New IO.MemoryStream(Code.GetGraphic(10, New Byte() {Dark.R, Dark.G, Dark.B, Dark.A}, New Byte() {Light.R, Light.G, Light.B, Light.A})), BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                Dim Side As Double = ResizeLength(WMark.ResizeWidth, WMark.ResizeFormat, ImageActualWidth)
                If Side <= 0 Then Side = Source.PixelWidth
                Dim QRImage As New Image With {.Source = Source, .Width = Side, .Height = Side, .Stretch = Stretch.Fill}
                RenderOptions.SetBitmapScalingMode(QRImage, BitmapScalingMode.NearestNeighbor)
                Return QRImage
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' A length in pixels from a resize field. A percentage is kept as a fraction (the QR code's
    ''' default 0.2 is 20%, 1.5 is 150%).
    ''' </summary>
    Private Function ResizeLength(ByVal Value As Double, ByVal Format As ResizeType, ByVal Full As Double) As Double
        If Format = ResizeType.Precentage Then Return Value * Full
        Return Value
    End Function

    ''' <summary>
    ''' The content repeated over the area with the spacing between copies: along the width for
    ''' HorizontalTiling, along the height for VerticalTiling.
    ''' </summary>
    Private Function TiledContent(ByVal Content As FrameworkElement, ByVal WMark As Watermark, ByVal AreaWidth As Double, ByVal AreaHeight As Double) As FrameworkElement
        Content.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Content.Arrange(New Rect(Content.DesiredSize))
        Dim Tile As New RenderTargetBitmap(Math.Max(1, CInt(Math.Ceiling(Content.DesiredSize.Width))), Math.Max(1, CInt(Math.Ceiling(Content.DesiredSize.Height))), 96, 96, PixelFormats.Pbgra32)
        Tile.Render(Content)
        Dim TileBrush As New ImageBrush(Tile) With {.TileMode = TileMode.Tile, .Stretch = Stretch.None, .AlignmentX = AlignmentX.Left, .AlignmentY = AlignmentY.Top,
            .ViewportUnits = BrushMappingMode.Absolute, .Viewport = New Rect(0, 0, Tile.PixelWidth + WMark.HorizontalSpacing, Tile.PixelHeight + WMark.VerticalSpacing)}
        Return New Rectangle With {.Width = If(WMark.HorizontalTiling, AreaWidth, Tile.PixelWidth), .Height = If(WMark.VerticalTiling, AreaHeight, Tile.PixelHeight), .Fill = TileBrush}
    End Function

    ''' <summary>
    ''' Puts the image's EXIF / IPTC values in place of the [EXIF:id|macro] and [IPTC:name|macro]
    ''' tags of a text; a value that can't be read gives "".
    ''' </summary>
    Private Function ReplaceTags(ByVal Text As String) As String
        Dim ImagePath As String = If(imgPreview.Tag Is Nothing, "", imgPreview.Tag.ToString)
        Return Regex.Replace(If(Text, ""), "\[(EXIF|IPTC):([^\]|]*)(?:\|([^\]]*))?\]",
            Function(m As Match) As String
                Try
                    If m.Groups(1).Value = "EXIF" Then Return General.GetDecodedEXIFValue(m.Groups(2).Value, ImagePath, m.Groups(3).Value)
                    Return General.GetIPTCValue(m.Groups(2).Value, ImagePath, m.Groups(3).Value)
                Catch
                    Return ""
                End Try
            End Function)
    End Function

    Private Function RowText(ByVal WMark As Watermark) As String
        Select Case WMark.Type
            Case WatermarkType.Text : Return If(WMark.Text, "").Split({vbCr, vbLf}, StringSplitOptions.None)(0)
            Case WatermarkType.Image : Return IO.Path.GetFileName(If(WMark.ImagePath, ""))
            Case WatermarkType.Shape : Return Phrases(CStr(422 + CInt(WMark.ShapeType)))
            Case Else : Return Phrases("421")
        End Select
    End Function

    ''' <summary>
    ''' Moves the dragged label with the mouse and keeps the place as the watermark's custom
    ''' position. A drag whose button went up unseen (a double-click's dialog took the release)
    ''' ends here.
    ''' </summary>
    Private Sub Handle_MouseMove(sender As Object, e As MouseEventArgs)
        Try
            If Not DragInProgress OrElse DragLabel IsNot sender Then Exit Sub
            If e.LeftButton <> MouseButtonState.Pressed Then
                Handle_MouseUp(sender, Nothing)
                Exit Sub
            End If
            Dim Moved As Vector = e.GetPosition(Me) - DragLabel.TranslatePoint(OriginalLabelMousePos, Me)
            ' A click's jitter doesn't move it: moving starts past the system's drag distance.
            If Not MoveFlag And Math.Abs(Moved.X) < SystemParameters.MinimumHorizontalDragDistance And Math.Abs(Moved.Y) < SystemParameters.MinimumVerticalDragDistance Then Exit Sub
            MoveFlag = True
            Dim WMark As Watermark = CType(DragLabel.Tag, Watermark)
            Dim Area As Thickness = WatermarkArea()
            Dim Pos As Point = e.GetPosition(CanvasPreview)
            WMark.Position = WatermarkPosition.Custom
            WMark.CustomPositionLeft = CInt(Pos.X - OriginalLabelMousePos.X - Area.Left)
            WMark.CustomPositionTop = CInt(Pos.Y - OriginalLabelMousePos.Y - Area.Top)
            PlaceLabel(DragLabel, WMark)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub WaterMark_CheckChanged(sender As Object, e As RoutedEventArgs)
        Try
            Dim CbEnable As CheckBox = CType(sender, CheckBox)
            CType(CbEnable.Tag, Watermark).IsEnabled = (CbEnable.IsChecked = True)
            RefreshWatermarks()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The free edition holds 2 watermarks at most (phrase 196); filter and copyright rows don't count.
    ''' </summary>
    Private Function CheckToAddWatermark() As Boolean
        If Main.Mode <> "Free" Then Return True
        Return lvWatermarks.Items.OfType(Of ListViewItem)().Count(Function(lvItem) TypeOf lvItem.Tag Is Watermark) < 2
    End Function

    Private Sub lvWatermarks_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lvWatermarks.MouseDoubleClick
        Try
            EditSelectedWatermark(e)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub lvWatermarks_KeyDown(sender As Object, e As KeyEventArgs) Handles lvWatermarks.KeyDown
        Try
            If e.Key = Input.Key.Enter Then
                EditSelectedWatermark(New MouseButtonEventArgs(Mouse.PrimaryDevice, Environment.TickCount, MouseButton.Left) With {.RoutedEvent = Control.MouseDoubleClickEvent})
            ElseIf e.Key = Input.Key.Delete Then
                RemoveSelectedWatermark()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected row's watermark as a double-click on its label does. The filter and
    ''' copyright rows have their own handlers.
    ''' </summary>
    Private Sub EditSelectedWatermark(ByVal e As MouseButtonEventArgs)
        Dim lvItem As ListViewItem = TryCast(lvWatermarks.SelectedItem, ListViewItem)
        If lvItem IsNot Nothing AndAlso TypeOf lvItem.Tag Is Watermark Then Handle_DoubleClick(FindLabel(CType(lvItem.Tag, Watermark).LabelName), e)
    End Sub

    Private Sub btnMoveUp_Click(sender As Object, e As RoutedEventArgs) Handles btnMoveUp.Click, mniMoveUp.Click
        Try
            MoveSelectedWatermark(-1)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnMoveDown_Click(sender As Object, e As RoutedEventArgs) Handles btnMoveDown.Click, mniMoveDown.Click
        Try
            MoveSelectedWatermark(1)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the selected watermark row with its neighbour watermark row, and the two labels in
    ''' CanvasPreview's drawing order (a later child is drawn over an earlier one).
    ''' </summary>
    Private Sub MoveSelectedWatermark(ByVal Steps As Integer)
        Dim Index As Integer = lvWatermarks.SelectedIndex
        Dim Target As Integer = Index + Steps
        If Index < 0 OrElse Target < 0 OrElse Target >= lvWatermarks.Items.Count Then Exit Sub
        Dim lvItem As ListViewItem = CType(lvWatermarks.Items(Index), ListViewItem)
        Dim lvOther As ListViewItem = CType(lvWatermarks.Items(Target), ListViewItem)
        If Not (TypeOf lvItem.Tag Is Watermark AndAlso TypeOf lvOther.Tag Is Watermark) Then Exit Sub
        Dim objLabel As Label = FindLabel(CType(lvItem.Tag, Watermark).LabelName)
        Dim LabelIndex As Integer = CanvasPreview.Children.IndexOf(FindLabel(CType(lvOther.Tag, Watermark).LabelName))
        If objLabel IsNot Nothing And LabelIndex > 0 Then
            CanvasPreview.Children.Remove(objLabel)
            CanvasPreview.Children.Insert(LabelIndex, objLabel)
        End If
        lvWatermarks.Items.RemoveAt(Index)
        lvWatermarks.Items.Insert(Target, lvItem)
        lvWatermarks.SelectedIndex = Target
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnDelete.Click
        Try
            mnuRemoveWatermark.PlacementTarget = btnDelete
            mnuRemoveWatermark.Placement = Primitives.PlacementMode.Top
            mnuRemoveWatermark.IsOpen = True
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub RemoveSelectedWatermark()
        Try
            Dim lvItem As ListViewItem = TryCast(lvWatermarks.SelectedItem, ListViewItem)
            If lvItem IsNot Nothing Then RemoveRow(lvItem)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub RemoveAllWateMarks()
        Try
            For Each lvItem As ListViewItem In lvWatermarks.Items.OfType(Of ListViewItem)().ToList()
                RemoveRow(lvItem)
            Next
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one row of the watermark list with what it stands for: a watermark with its label,
    ''' the filter (back to None), the borders and shadow (a PhotoEffects Tag), or the copyright data.
    ''' </summary>
    Private Sub RemoveRow(ByVal lvItem As ListViewItem)
        If TypeOf lvItem.Tag Is Watermark Then
            RemoveWaterMark(CType(lvItem.Tag, Watermark))
            Exit Sub
        End If
        lvWatermarks.Items.Remove(lvItem)
        If TypeOf lvItem.Tag Is Filter Then
            Main.SelectedFilter = Filter.None
            FilterListItem = Nothing
            MakeFilterImage()
        ElseIf TypeOf lvItem.Tag Is PhotoEffects Then
            PhotoEffect = New PhotoEffects With {.EnableShadow = False}
            AddEffects(PhotoEffect, True)
        Else
            CopyrightData = Nothing
            SaveCopyrightData()
        End If
    End Sub

    Private Sub RemoveWaterMark(ByVal WMark As Watermark)
        For Each lvItem As ListViewItem In lvWatermarks.Items
            If lvItem.Tag Is WMark Then
                lvWatermarks.Items.Remove(lvItem)
                Exit For
            End If
        Next
        Dim objLabel As Label = FindLabel(WMark.LabelName)
        If objLabel IsNot Nothing Then CanvasPreview.Children.Remove(objLabel)
    End Sub

End Class
