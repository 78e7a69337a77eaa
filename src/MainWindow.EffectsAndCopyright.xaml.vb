Imports uMark.Solution
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Shows the borders and shadow around the preview image, inside CanvasPreview so that a render of
    ''' CanvasOuter at CanvasPreview's size carries them: the borders are ImageBorder's BorderThickness, the
    ''' shadow is ImageBorder's DropShadowEffect with a Margin that leaves room for it on a white CanvasPreview.
    ''' The image itself therefore sits at ImageBorder.Margin + ImageBorder.BorderThickness inside CanvasPreview.
    ''' Keeps one "border" row in lvWatermarks (Tag the PhotoEffects) while there is a border or a shadow.
    ''' </summary>
    Friend Sub AddEffects(ByVal E As PhotoEffects, ByVal Refresh As Boolean)
        Try
            PhotoEffect = E
            ImageBorder.BorderThickness = New Thickness(E.LeftBorderThickness, E.TopBorderThickness, E.RightBorderThickness, E.BottomBorderThickness)
            ImageBorder.BorderBrush = BorderBrushOf(E)
            Dim Shadow As Boolean = E.EnableShadow And (E.ShadowSize > 0 Or E.ShadowSpread > 0)
            If Shadow Then
                Dim Shade As New DropShadowEffect
                Shade.Color = E.ShadowColor
                Shade.Direction = E.ShadowDirection
                Shade.ShadowDepth = E.ShadowSize
                Shade.BlurRadius = E.ShadowSpread
                ImageBorder.Effect = Shade
                ' Direction 0 points right and turns counter-clockwise; the blur reaches ShadowSpread further.
                Dim Dx As Double = E.ShadowSize * Math.Cos(E.ShadowDirection * Math.PI / 180)
                Dim Dy As Double = -E.ShadowSize * Math.Sin(E.ShadowDirection * Math.PI / 180)
                ImageBorder.Margin = New Thickness(Math.Max(0, -Dx) + E.ShadowSpread, Math.Max(0, -Dy) + E.ShadowSpread,
                                                   Math.Max(0, Dx) + E.ShadowSpread, Math.Max(0, Dy) + E.ShadowSpread)
                CanvasPreview.Background = Media.Brushes.White
            Else
                ImageBorder.Effect = Nothing
                ImageBorder.Margin = New Thickness(0)
                CanvasPreview.Background = Nothing
            End If

            Dim Row As ListViewItem = Nothing
            For Each Item As ListViewItem In lvWatermarks.Items
                If TypeOf Item.Tag Is PhotoEffects Then Row = Item
            Next
            If E.TopBorderThickness + E.LeftBorderThickness + E.RightBorderThickness + E.BottomBorderThickness = 0 And Not Shadow Then
                If Row IsNot Nothing Then lvWatermarks.Items.Remove(Row)
            ElseIf Row Is Nothing Then
                Row = NewListRow("border", Phrases("521"), E)
                AddHandler Row.MouseDoubleClick, AddressOf mniAddBorder_Click
                lvWatermarks.Items.Insert(0, Row)
            Else
                Row.Tag = E
            End If
            If Refresh Then RefreshWatermarks()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One colour (RightBorderColor with SameBorder, the one colour a settings file holds) gives a solid
    ''' brush. Four colours give a DrawingBrush of four pieces, each from its two outer corners over its two
    ''' inner corners to the centre, drawn for the image's present size (the pieces always cover the whole box).
    ''' </summary>
    Private Function BorderBrushOf(ByVal E As PhotoEffects) As Media.Brush
        Dim Colors() As Media.Color = {E.TopBorderColor, E.RightBorderColor, E.BottomBorderColor, E.LeftBorderColor}
        If E.SameBorder Or Colors.All(Function(C) C = Colors(0)) Then Return New Media.SolidColorBrush(E.RightBorderColor)
        Dim W As Double = 2, H As Double = 2, X1 As Double = 1, Y1 As Double = 1, X2 As Double = 1, Y2 As Double = 1
        If ImageActualWidth > 0 And ImageActualHeight > 0 Then
            X1 = E.LeftBorderThickness
            Y1 = E.TopBorderThickness
            W = X1 + ImageActualWidth + E.RightBorderThickness
            H = Y1 + ImageActualHeight + E.BottomBorderThickness
            X2 = W - E.RightBorderThickness
            Y2 = H - E.BottomBorderThickness
        End If
        Dim P() As Point = {New Point(0, 0), New Point(W, 0), New Point(W, H), New Point(0, H),
                            New Point(X1, Y1), New Point(X2, Y1), New Point(X2, Y2), New Point(X1, Y2)}
        Dim Pieces As New Media.DrawingGroup
        For i As Integer = 0 To 3
            Dim j As Integer = (i + 1) Mod 4
            Dim Figure As New Media.PathFigure(P(i), {New Media.PolyLineSegment({P(j), P(4 + j), New Point(W / 2, H / 2), P(4 + i)}, False)}, True)
            Pieces.Children.Add(New Media.GeometryDrawing(New Media.SolidColorBrush(Colors(i)), Nothing, New Media.PathGeometry({Figure})))
        Next
        Return New Media.DrawingBrush(Pieces)
    End Function

    ''' <summary>
    ''' A list row as the watermark rows are made (CheckBox, icon, text); the CheckBox is hidden, it only keeps the layout.
    ''' </summary>
    Private Function NewListRow(ByVal Icon As String, ByVal Text As String, ByVal Tag As Object) As ListViewItem
        Dim Panel As New StackPanel
        Panel.Orientation = Orientation.Horizontal
        Panel.Children.Add(New CheckBox With {.Margin = New Thickness(2), .Visibility = Visibility.Hidden})
        Panel.Children.Add(New Image With {.Width = 16, .Height = 16,
            .Source = New Media.Imaging.BitmapImage(New Uri("/uMark5;component/Images/" & Icon & ".png", UriKind.Relative))})
        Panel.Children.Add(New Label With {.Content = Text, .Padding = New Thickness(0), .Margin = New Thickness(4, 0, 0, 0),
            .VerticalContentAlignment = VerticalAlignment.Center})
        Return New ListViewItem With {.Content = Panel, .Tag = Tag}
    End Function

    ''' <summary>
    ''' Keeps the one filter row at the top of lvWatermarks (none for Filter.None); Refresh shows the preview again.
    ''' </summary>
    Friend Sub addFilter(ByVal Refresh As Boolean)
        Try
            If FilterListItem IsNot Nothing Then lvWatermarks.Items.Remove(FilterListItem)
            FilterListItem = Nothing
            If SelectedFilter <> Filter.None Then
                FilterListItem = NewListRow("filter", SelectedFilter.ToString, SelectedFilter)
                AddHandler FilterListItem.KeyDown, AddressOf Filter_KeyDown
                AddHandler FilterListItem.MouseDoubleClick, AddressOf mniAddFilter_Click
                lvWatermarks.Items.Insert(0, FilterListItem)
            End If
            If Refresh Then MakeFilterImage()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The copyright row as AddCopyrightData makes it: the row without a Tag (or with a CopyRight).
    ''' </summary>
    Private Function CopyrightRow() As ListViewItem
        For Each Item As ListViewItem In lvWatermarks.Items
            If Item.Tag Is Nothing OrElse TypeOf Item.Tag Is CopyRight Then Return Item
        Next
        Return Nothing
    End Function

    Private ReadOnly Property CopyrightFile As String
        Get
            Return AppDataDir & "Copyright.xml"
        End Get
    End Property

    ''' <summary>
    ''' CopyrightData from Copyright.xml in AppDataDir, Nothing without the file; adds the copyright row when
    ''' the list has none yet.
    ''' </summary>
    Private Sub LoadCopyrightData()
        Try
            If Not IO.File.Exists(CopyrightFile) Then
                CopyrightData = Nothing
                Exit Sub
            End If
            Using Reader As New IO.StreamReader(CopyrightFile)
                CopyrightData = CType(New System.Xml.Serialization.XmlSerializer(GetType(CopyRight)).Deserialize(Reader), CopyRight)
            End Using
            If CopyrightRow() Is Nothing Then AddCopyrightData(CopyrightData)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes CopyrightData to Copyright.xml (deletes the file when it is Nothing) and sets the copyright
    ''' row's CheckBox to its Enabled.
    ''' </summary>
    Private Sub SaveCopyrightData()
        Try
            If CopyrightData Is Nothing Then
                IO.File.Delete(CopyrightFile)
                Exit Sub
            End If
            Using Writer As New IO.StreamWriter(CopyrightFile)
                Call New System.Xml.Serialization.XmlSerializer(GetType(CopyRight)).Serialize(Writer, CopyrightData)
            End Using
            Dim Row As ListViewItem = CopyrightRow()
            If Row IsNot Nothing Then CType(CType(Row.Content, StackPanel).Children(0), CheckBox).IsChecked = CopyrightData.Enabled
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub Copyright_DoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        Try
            OpenCopyrightMetadata()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub Copyright_Checked(sender As Object, e As RoutedEventArgs)
        Try
            CopyrightData.Enabled = True
            SaveCopyrightData()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub Copyright_UnChecked(sender As Object, e As RoutedEventArgs)
        Try
            CopyrightData.Enabled = False
            SaveCopyrightData()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub mniAddFilter_Click(sender As Object, e As RoutedEventArgs) Handles mniAddFilter.Click, mniAddFilter2.Click
        Try
            FilterWindow.Instance.Owner = Me
            FilterWindow.Instance.ShowDialog()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

End Class
