Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Edits the borders and shadow of a PhotoEffects. The caller sets PhotoEffect before ShowDialog and
''' hands it to AddEffects afterwards; OK writes the controls into it, closing or Cancel leaves it as it was.
''' </summary>
Public Class EffectsSettings
    Inherits Window

    ''' <summary>
    ''' One shared window serves the whole run. Its Closing is cancelled, so it is only ever hidden
    ''' and can be shown again, and its constructor, with SetLanguage, runs once.
    ''' </summary>
    Public Shared Instance As New EffectsSettings
    ''' <summary>
    ''' Edited in place: OK writes into this same object, so the caller's reference sees the new
    ''' values. It must not be Nothing when OK is clicked.
    ''' </summary>
    Public PhotoEffect As PhotoEffects

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because the named controls exist only from then on.
        SetLanguage()
    End Sub

    Private Sub SetLanguage()
        If General.Lang <> "en" Then
            Me.Title = General.Phrases("520")
            grpBorder.Header = General.Phrases("521")
            lblTop.Content = General.Phrases("522")
            lblLeft.Content = General.Phrases("523")
            lblRight.Content = General.Phrases("524")
            lblBottom.Content = General.Phrases("525")
            chkSameBorder.Content = General.Phrases("526")
            chkApplyOnBorder.Content = General.Phrases("527")
            grpShadow.Header = General.Phrases("528")
            chkEnableShadow.Content = General.Phrases("529")
            lblShadowColor.Content = General.Phrases("530")
            lblDirection.Content = General.Phrases("531")
            lblSize.Content = General.Phrases("532")
            lblSpread.Content = General.Phrases("533")
            btnOK.Content = General.Phrases("99")
            btnCancel.Content = General.Phrases("534")
        End If
    End Sub

    ''' <summary>
    ''' The shared window is shown many times: each time it shows PhotoEffect's values. SameBorder is set
    ''' after the thicknesses so that loading keeps four different ones; with SameBorder every side shows
    ''' RightBorderColor, the one colour a settings file holds (see LoadSetting).
    ''' </summary>
    Private Sub EffectsSettings_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        Try
            ' IsVisibleChanged also fires when the window hides, and the IsVisible test skips
            ' reloading in that case.
            If Not IsVisible Or PhotoEffect Is Nothing Then Exit Sub
            With PhotoEffect
                ' If SameBorder were still on from the last showing, Side_ValueChanged would copy
                ' each slider to all four. Setting top to 5 would move every side to 5, then left
                ' to 10 would move every side to 10.
                chkSameBorder.IsChecked = False
                sldTop.Value = .TopBorderThickness
                sldLeft.Value = .LeftBorderThickness
                sldRight.Value = .RightBorderThickness
                sldBottom.Value = .BottomBorderThickness
                ' Checking the box now moves no slider, so the four loaded thicknesses stay until
                ' one slider is dragged.
                chkSameBorder.IsChecked = .SameBorder
                rcTop.Fill = New SolidColorBrush(If(.SameBorder, .RightBorderColor, .TopBorderColor))
                rcLeft.Fill = New SolidColorBrush(If(.SameBorder, .RightBorderColor, .LeftBorderColor))
                rcRight.Fill = New SolidColorBrush(.RightBorderColor)
                rcBottom.Fill = New SolidColorBrush(If(.SameBorder, .RightBorderColor, .BottomBorderColor))
                chkApplyOnBorder.IsChecked = .ApplyWatermarkOnBorder
                chkEnableShadow.IsChecked = .EnableShadow
                rcShadow.Fill = New SolidColorBrush(.ShadowColor)
                sldDirection.Value = .ShadowDirection
                sldSize.Value = .ShadowSize
                sldSpread.Value = .ShadowSpread
            End With
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The three copies raise ValueChanged again, but with the value each slider already holds, so
    ''' no further change is raised and the chain stops after one round. An IsChecked of Nothing
    ''' counts as False.
    ''' </summary>
    Private Sub Side_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldTop.ValueChanged, sldLeft.ValueChanged, sldRight.ValueChanged, sldBottom.ValueChanged
        If chkSameBorder.IsChecked Then
            sldTop.Value = e.NewValue
            sldLeft.Value = e.NewValue
            sldRight.Value = e.NewValue
            sldBottom.Value = e.NewValue
        End If
    End Sub

    ''' <summary>
    ''' Each colour button holds a Rectangle filled with its colour. With SameBorder a border colour goes to all four sides.
    ''' </summary>
    Private Sub Color_Click(sender As Object, e As RoutedEventArgs) Handles btnTopColor.Click, btnLeftColor.Click, btnRightColor.Click, btnBottomColor.Click, btnShadowColor.Click
        Try
            ' The sender must be a Button whose Content is a Rectangle filled with a
            ' SolidColorBrush. SwatchColor relies on that brush type.
            Dim Swatch As Shapes.Rectangle = CType(CType(sender, Button).Content, Shapes.Rectangle)
            Dim Current As Color = SwatchColor(Swatch)
            Dim Dialog As New System.Windows.Forms.ColorDialog
            Dialog.FullOpen = True
            ' The Windows Forms dialog uses System.Drawing colours, so each colour is converted
            ' component by component, alpha included, in both directions.
            Dialog.Color = System.Drawing.Color.FromArgb(Current.A, Current.R, Current.G, Current.B)
            If Dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            Dim Fill As New SolidColorBrush(Color.FromArgb(Dialog.Color.A, Dialog.Color.R, Dialog.Color.G, Dialog.Color.B))
            ' The shadow swatch is excluded, so its colour never spreads to the borders.
            If chkSameBorder.IsChecked.Value AndAlso sender IsNot btnShadowColor Then
                rcTop.Fill = Fill
                rcLeft.Fill = Fill
                rcRight.Fill = Fill
                rcBottom.Fill = Fill
            Else
                Swatch.Fill = Fill
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Function SwatchColor(ByVal Swatch As Shapes.Rectangle) As Color
        Return CType(Swatch.Fill, SolidColorBrush).Color
    End Function

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            With PhotoEffect
                ' Slider values are Doubles, and CInt rounds half to even: 2.5 gives 2 and 3.5
                ' gives 4.
                .TopBorderThickness = CInt(sldTop.Value)
                .LeftBorderThickness = CInt(sldLeft.Value)
                .RightBorderThickness = CInt(sldRight.Value)
                .BottomBorderThickness = CInt(sldBottom.Value)
                ' The colours are read back from the swatch fills, which are the only place the
                ' picked colours are kept between the colour dialog and OK.
                .TopBorderColor = SwatchColor(rcTop)
                .LeftBorderColor = SwatchColor(rcLeft)
                .RightBorderColor = SwatchColor(rcRight)
                .BottomBorderColor = SwatchColor(rcBottom)
                .SameBorder = chkSameBorder.IsChecked.Value
                .ApplyWatermarkOnBorder = chkApplyOnBorder.IsChecked.Value
                .EnableShadow = chkEnableShadow.IsChecked.Value
                .ShadowColor = SwatchColor(rcShadow)
                .ShadowDirection = CInt(sldDirection.Value)
                .ShadowSize = CInt(sldSize.Value)
                .ShadowSpread = CInt(sldSpread.Value)
            End With
            ' Hiding ends the ShowDialog loop and returns to the caller while keeping the shared
            ' instance usable.
            Hide()
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Hide()
    End Sub

    Private Sub EffectsSettings_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' A WPF window cannot be shown again once it has closed, so the close is turned into a
        ' hide.
        e.Cancel = True
        Hide()
    End Sub

End Class
