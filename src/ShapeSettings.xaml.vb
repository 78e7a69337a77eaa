Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Globalization

''' <summary>
''' One shared editor for shape watermarks that writes each change back at once when the shape
''' already has a LabelName; it also holds the position, colour and label helpers that
''' QRWindowSettings uses.
''' </summary>
Public Class ShapeSettings
    Inherits Window

    ''' <summary>
    ''' The one instance the program uses; Window_Closing only hides it.
    ''' </summary>
    Public Shared Instance As New ShapeSettings
    ''' <summary>
    ''' The shape being edited, set before showing; ShowValues fills the controls from it and
    ''' ApplyValues writes them back.
    ''' </summary>
    Public WShape As Watermark
    ''' <summary>
    ''' True while ShowValues fills the controls, so their change events don't write back half-filled values.
    ''' </summary>
    Private Loading As Boolean

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SetLanguage()
    End Sub

    Private Sub SetLanguage()
        If Lang <> "en" Then
            Title = Phrases("480")
            lblShape.Content = Phrases("481")
            lblSides.Content = Phrases("482")
            lblWidth.Content = Phrases("483")
            lblHeight.Content = Phrases("484")
            lblTransparency.Content = Phrases("488")
            lblRotation.Content = Phrases("489")
            gbColor.Header = Phrases("485")
            rbSolidColor.Content = Phrases("486")
            rbGradient.Content = Phrases("487")
            gbTiling.Header = Phrases("497")
            chkHorizontalTiling.Content = Phrases("498")
            chkVerticalTiling.Content = Phrases("499")
            lblHorizontalSpacing.Content = Phrases("500")
            lblVerticalSpacing.Content = Phrases("500")
            btnOK.Content = Phrases("99")
            ' One phrase per shape type in enum order, 501 for Rectangle through 504 for Polygon,
            ' so cmbShapeType's items must follow WatermarkShapeType.
            For i As Integer = 0 To WatermarkShapeType.Polygon
                CType(cmbShapeType.Items(i), ComboBoxItem).Content = Phrases(CStr(501 + i))
            Next
            ' The index of FillIds is the WatermarkFill value; its first two entries reuse the
            ' vertical and horizontal tiling phrases.
            Dim FillIds() As String = {"499", "498", "505", "506", "507"}
            For i As Integer = 0 To WatermarkFill.Radial
                CType(cmbGradientType.Items(i), ComboBoxItem).Content = Phrases(FillIds(i))
            Next
            SetPositionLanguage(gbPosition, rbCustomPosition, lblLeft, lblTop, gbPadding, lblPaddingLeft, lblPaddingTop, lblPaddingRight, lblPaddingBottom)
        End If
    End Sub

    ''' <summary>
    ''' Relabels the position and padding block that this window and QRWindowSettings share.
    ''' </summary>
    Friend Shared Sub SetPositionLanguage(ByVal Position As GroupBox, ByVal Custom As RadioButton, ByVal L As Label, ByVal T As Label, ByVal Padding As GroupBox, ByVal PL As Label, ByVal PT As Label, ByVal PR As Label, ByVal PB As Label)
        ' Each left and top label pair shares one phrase, for the custom position and for the
        ' padding alike.
        Position.Header = Phrases("490")
        Custom.Content = Phrases("491")
        L.Content = Phrases("492") : PL.Content = Phrases("492")
        T.Content = Phrases("493") : PT.Content = Phrases("493")
        PR.Content = Phrases("494")
        PB.Content = Phrases("495")
        Padding.Header = Phrases("496")
    End Sub

    ''' <summary>
    ''' Lets the user choose the colour of a colour button (its Background holds the colour); True when one was chosen.
    ''' </summary>
    Friend Shared Function PickColor(ByVal Btn As Button) As Boolean
        ' The colour dialog works in System.Drawing colours, so only red, green and blue cross
        ' over; the alpha of the button's colour is not passed on.
        Dim c As Color = CType(Btn.Background, SolidColorBrush).Color
        Using dlg As New System.Windows.Forms.ColorDialog With {.FullOpen = True, .Color = System.Drawing.Color.FromArgb(c.R, c.G, c.B)}
            ' A cancelled dialog leaves the button as it was and returns False, so callers skip
            ' their update.
            If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
            ' Color.FromRgb gives an opaque colour; how see-through the watermark is comes from
            ' its own transparency slider.
            Btn.Background = New SolidColorBrush(Color.FromRgb(dlg.Color.R, dlg.Color.G, dlg.Color.B))
            Return True
        End Using
    End Function

    ''' <summary>
    ''' The preset whose radio button is checked in Presets (in WatermarkPosition order), else Custom.
    ''' </summary>
    Friend Shared Function CheckedPosition(ByVal Presets As Panel) As WatermarkPosition
        ' Checks the nine presets, TopLeft (0) to BottomRight (8), in child order; the first
        ' checked one wins, and if none is checked the result is Custom.
        For i As Integer = 0 To WatermarkPosition.BottomRight
            If CType(Presets.Children(i), RadioButton).IsChecked Then Return CType(i, WatermarkPosition)
        Next
        Return WatermarkPosition.Custom
    End Function

    Private Sub Window_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' Refills the controls each time the window is shown, so editing always starts from
        ' WShape's current values.
        If CBool(e.NewValue) AndAlso WShape IsNot Nothing Then ShowValues()
    End Sub

    Private Sub ShowValues()
        ' Setting the controls below raises their change events; with Loading set, ValuesChanged
        ' only updates enabled states and does not copy a half-filled form into WShape.
        Loading = True
        Try
            With WShape
                ' The combo box index is the WatermarkShapeType value, just as cmbGradientType's
                ' is the WatermarkFill value; ApplyValues casts them back the same way.
                cmbShapeType.SelectedIndex = .ShapeType
                txtSides.Text = CStr(.Sides)
                ' The invariant culture keeps the dot decimal that Val expects, so 12.5
                ' round-trips instead of becoming 12 on a comma locale.
                txtWidth.Text = .Width.ToString(CultureInfo.InvariantCulture)
                txtHeight.Text = .Height.ToString(CultureInfo.InvariantCulture)
                sldTransparency.Value = .Transparency
                txtRotation.Text = CStr(.Rotation)
                rbGradient.IsChecked = .IsGradient
                rbSolidColor.IsChecked = Not .IsGradient
                btnSolidColor.Background = New SolidColorBrush(.SolidColor)
                btnFirstColor.Background = New SolidColorBrush(.FirstColor)
                btnSecondColor.Background = New SolidColorBrush(.SecondColor)
                cmbGradientType.SelectedIndex = .GradientType
                If .Position = WatermarkPosition.Custom Then
                    rbCustomPosition.IsChecked = True
                Else
                    CType(ugPresets.Children(.Position), RadioButton).IsChecked = True
                End If
                txtLeft.Text = CStr(.CustomPositionLeft)
                txtTop.Text = CStr(.CustomPositionTop)
                txtPaddingLeft.Text = CStr(.PaddingLeft)
                txtPaddingTop.Text = CStr(.PaddingTop)
                txtPaddingRight.Text = CStr(.PaddingRight)
                txtPaddingBottom.Text = CStr(.PaddingBottom)
                chkHorizontalTiling.IsChecked = .HorizontalTiling
                chkVerticalTiling.IsChecked = .VerticalTiling
                txtHorizontalSpacing.Text = CStr(.HorizontalSpacing)
                txtVerticalSpacing.Text = CStr(.VerticalSpacing)
            End With
            ' Change events fire only for controls whose value actually changed, so this call
            ' makes sure the enabled states match the loaded values.
            ValuesChanged(Nothing, Nothing)
        Catch ex As Exception
            LogError(ex)
        End Try
        ' Reset after the Try, so a failure while filling does not leave live updates switched
        ' off.
        Loading = False
    End Sub

    Private Sub ApplyValues()
        With WShape
            .ShapeType = CType(cmbShapeType.SelectedIndex, WatermarkShapeType)
            ' Val gives 0 for empty or non-numeric text and stops at the first character it cannot
            ' read; CInt then rounds, halves to even.
            .Sides = CInt(Val(txtSides.Text))
            .Width = Val(txtWidth.Text)
            .Height = Val(txtHeight.Text)
            .Transparency = CInt(sldTransparency.Value)
            .Rotation = CInt(Val(txtRotation.Text))
            .IsGradient = rbGradient.IsChecked.Value
            .SolidColor = CType(btnSolidColor.Background, SolidColorBrush).Color
            .FirstColor = CType(btnFirstColor.Background, SolidColorBrush).Color
            .SecondColor = CType(btnSecondColor.Background, SolidColorBrush).Color
            .GradientType = CType(cmbGradientType.SelectedIndex, WatermarkFill)
            ' Custom when none of the nine presets is checked.
            .Position = CheckedPosition(ugPresets)
            .CustomPositionLeft = CInt(Val(txtLeft.Text))
            .CustomPositionTop = CInt(Val(txtTop.Text))
            .PaddingLeft = CInt(Val(txtPaddingLeft.Text))
            .PaddingTop = CInt(Val(txtPaddingTop.Text))
            .PaddingRight = CInt(Val(txtPaddingRight.Text))
            .PaddingBottom = CInt(Val(txtPaddingBottom.Text))
            .HorizontalTiling = chkHorizontalTiling.IsChecked.Value
            .VerticalTiling = chkVerticalTiling.IsChecked.Value
            .HorizontalSpacing = CInt(Val(txtHorizontalSpacing.Text))
            .VerticalSpacing = CInt(Val(txtVerticalSpacing.Text))
        End With
    End Sub

    ''' <summary>
    ''' Keeps Sides and the padding enabled only where they apply, and shows the changes of a shape
    ''' already on the preview at once.
    ''' </summary>
    Private Sub ValuesChanged(sender As Object, e As EventArgs) Handles cmbShapeType.SelectionChanged, cmbGradientType.SelectionChanged,
            txtSides.TextChanged, txtWidth.TextChanged, txtHeight.TextChanged, txtRotation.TextChanged, sldTransparency.ValueChanged,
            rbGradient.Checked, rbSolidColor.Checked, rbCustomPosition.Checked, rbCustomPosition.Unchecked,
            txtLeft.TextChanged, txtTop.TextChanged, txtPaddingLeft.TextChanged, txtPaddingTop.TextChanged, txtPaddingRight.TextChanged,
            txtPaddingBottom.TextChanged, chkHorizontalTiling.Checked, chkHorizontalTiling.Unchecked, chkVerticalTiling.Checked,
            chkVerticalTiling.Unchecked, txtHorizontalSpacing.TextChanged, txtVerticalSpacing.TextChanged
        ' Without a shape there is nothing to enable or apply.
        If WShape Is Nothing Then Return
        Try
            ' Sides applies to Star and Polygon, the types from index 2 on; Rectangle and Ellipse
            ' disable it.
            txtSides.IsEnabled = cmbShapeType.SelectedIndex >= WatermarkShapeType.Star
            ' Padding applies only to preset positions.
            gbPadding.IsEnabled = Not rbCustomPosition.IsChecked.Value
            ' While ShowValues fills the form, or for a shape that has no LabelName yet, edits
            ' stay in the controls; btnOK_Click applies and adds such a shape.
            If Loading OrElse WShape.LabelName Is Nothing Then Return
            ' The whole form is written back on every change and then the main window redraws, so
            ' the preview follows each keystroke.
            ApplyValues()
            CType(Owner, MainWindow).RefreshWatermarks()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Wired in the XAML on ugPresets (its nine radio buttons have no names).
    ''' </summary>
    Private Sub PresetPosition_Checked(sender As Object, e As RoutedEventArgs)
        ' Checking a preset changes the position, so it takes the same path as the named controls.
        ValuesChanged(sender, e)
    End Sub

    Private Sub ColorButton_Click(sender As Object, e As RoutedEventArgs) Handles btnSolidColor.Click, btnFirstColor.Click, btnSecondColor.Click
        Try
            ' Only a colour actually picked triggers an update; a cancelled dialog changes
            ' nothing.
            If PickColor(CType(sender, Button)) Then ValuesChanged(sender, e)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' Applies the form even when live updates already wrote it, since a new shape has
            ' received no values yet.
            ApplyValues()
            ' A shape with no LabelName is handed to AddWaterMarkItem as new; otherwise the main
            ' window only redraws.
            If WShape.LabelName Is Nothing Then
                CType(Owner, MainWindow).AddWaterMarkItem(WShape, True)
            Else
                CType(Owner, MainWindow).RefreshWatermarks()
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
        ' Outside the Try, so the window hides even if applying failed.
        Hide()
    End Sub

    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancelled so the shared Instance is never closed, only hidden, and can be shown again.
        e.Cancel = True
        Hide()
    End Sub

End Class
