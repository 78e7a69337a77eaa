Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Writes the watermark list, the filter, the copyright flag and the borders and shadow into
    ''' the named .ucs file of SettingsDir, in the layout that LoadSetting reads back.
    ''' </summary>
    Private Sub btnSaveWatermark_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveWatermark.Click, mniSaveWatermark.Click
        Try
            ' Trim makes a name of blanks count as no name, and a cancelled InputBox also returns
            ' "", so both cases end here before any file is touched.
            Dim SettingName As String = InputBox(Phrases("560"), Phrases("36")).Trim
            If SettingName = "" Then Return
            ' SettingsDir is joined without a separator, so it must already end with one; a name
            ' "Logo" gives SettingsDir & "Logo.ucs".
            Dim FileName As String = SettingsDir & SettingName & ".ucs"
            ' Because of AndAlso, the overwrite question is asked only when the file already
            ' exists, and any answer other than Yes stops the save before the file is opened.
            If File.Exists(FileName) AndAlso MsgBox(Phrases("561"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Return

            ' Only list rows whose Tag holds a Watermark are collected. This same list is written
            ' to the file and later stamped with SettingName, so both steps see the same
            ' watermarks.
            Dim Marks As New List(Of Watermark)
            For Each item As ListViewItem In lvWatermarks.Items
                If TypeOf item.Tag Is Watermark Then Marks.Add(CType(item.Tag, Watermark))
            Next

            ' Entitized line breaks keep a multi-line text exactly as it was typed.
            Using w As XmlWriter = XmlWriter.Create(FileName, New XmlWriterSettings With {.Indent = True, .NewLineHandling = NewLineHandling.Entitize})
                ' The root holds every Watermark element, then SelectedFilter and Metadata, then
                ' PhotoEffects; the last WriteEndElement closes it.
                w.WriteStartElement("Watermarklist")
                For Each WM As Watermark In Marks
                    w.WriteStartElement("Watermark")
                    ' LoadSetting reads the type from the second attribute.
                    w.WriteAttributeString("Name", WM.LabelName)
                    ' CInt writes the enum as its number, for example "3" rather than the member
                    ' name, in the same way WriteSettingValues treats every other enum.
                    w.WriteAttributeString("Type", CInt(WM.Type).ToString)
                    ' An empty element has no child node for LoadSetting to read, so empty texts
                    ' are left out and the defaults stay.
                    If Not String.IsNullOrEmpty(WM.Text) Then
                        w.WriteStartElement("Text")
                        ' Keeps a text of spaces only, which loading would drop otherwise.
                        w.WriteAttributeString("xml", "space", Nothing, "preserve")
                        w.WriteString(WM.Text)
                        w.WriteEndElement()
                    End If
                    ' A Font element is written only when a family is set, while the block below
                    ' is written for every watermark whatever its type.
                    If Not String.IsNullOrEmpty(WM.FontFamily) Then
                        w.WriteStartElement("Font")
                        WriteSettingValues(w, "Family", WM.FontFamily, "Bold", WM.FontBold, "Italic", WM.FontItalic, "Underline", WM.FontUnderline,
                                           "Strikethrough", WM.FontStrikethrough, "Size", WM.FontSize, "IsRelative", WM.IsRelative)
                        w.WriteEndElement()
                    End If
                    If Not String.IsNullOrEmpty(WM.ImagePath) Then w.WriteElementString("LogoPath", WM.ImagePath)
                    ' Each pair becomes one child element of Watermark with the value's text. The
                    ' names written here are the keys of the file, so renaming one changes the
                    ' layout that is saved.
                    WriteSettingValues(w, "Shadow", WM.Shadow, "ShadowColor", WM.ShadowColor, "Color", WM.TextColor, "Transparency", WM.Transparency,
                                       "ShadowDirection", WM.ShadowDirection, "OutlineThickness", WM.OutlineThickness, "UseTransParentColor", WM.UseTransParentColor,
                                       "ProportionalResize", WM.ProportionalResize, "TextEffect", WM.TextEffect, "OutlineColor", WM.OutlineColor,
                                       "Rotation", WM.Rotation, "Position", WM.Position, "PaddingTop", WM.PaddingTop, "PaddingBottom", WM.PaddingBottom,
                                       "PaddingLeft", WM.PaddingLeft, "PaddingRight", WM.PaddingRight, "CustomPositionLeft", WM.CustomPositionLeft,
                                       "CustomPositionTop", WM.CustomPositionTop, "HTiling", WM.HorizontalTiling, "HSpacing", WM.HorizontalSpacing,
                                       "VTiling", WM.VerticalTiling, "VSpacing", WM.VerticalSpacing, "IsTransparent", WM.IsTransparent,
                                       "TransparentColor", WM.TransparentColor, "ResizeWidthByPercent", WM.ResizeWidthByPercent,
                                       "ResizeHeightByPercent", WM.ResizeHeightByPercent, "Height", WM.Height, "Width", WM.Width, "Sides", WM.Sides,
                                       "ShapeType", WM.ShapeType, "GradientType", WM.GradientType, "IsGradient", WM.IsGradient,
                                       "ResizebyWidth", WM.ResizeByWidth, "ResizeImage", WM.ResizeImage, "ResizeFormat", WM.ResizeFormat,
                                       "ResizeHeight", WM.ResizeHeight, "ResizeWidth", WM.ResizeWidth, "AspectRatio", WM.AspectRatio,
                                       "DontEnlargeSmallImage", WM.DontEnlargeSmallImage, "SolidColor", WM.SolidColor, "FirstColor", WM.FirstColor,
                                       "SecondColor", WM.SecondColor, "IsEnabled", WM.IsEnabled, "TextAlign", WM.TextAlign, "LongerSide", WM.LongerSide,
                                       "CreateBW", WM.CreateBW)
                    w.WriteEndElement()
                Next
                WriteSettingValues(w, "SelectedFilter", Main.SelectedFilter, "Metadata", If(CopyrightData IsNot Nothing AndAlso CopyrightData.Enabled, 1, 0))
                ' LoadSetting reads the borders from the first child and the shadow from the second.
                ' It reads BorderColor into the right border colour.
                w.WriteStartElement("PhotoEffects")
                w.WriteStartElement("Border")
                ' Of the border colours only RightBorderColor is written, under the single name
                ' BorderColor.
                WriteSettingValues(w, "BorderColor", PhotoEffect.RightBorderColor, "TopBorderThickness", PhotoEffect.TopBorderThickness,
                                   "BottomBorderThickness", PhotoEffect.BottomBorderThickness, "LeftBorderThickness", PhotoEffect.LeftBorderThickness,
                                   "RightBorderThickness", PhotoEffect.RightBorderThickness, "ApplyWatermarkOnBorder", PhotoEffect.ApplyWatermarkOnBorder)
                w.WriteEndElement()
                w.WriteStartElement("Shadow")
                ' The "#" colour must come first: it tells LoadSetting that size and spread are not swapped.
                WriteSettingValues(w, "ShadowColor", PhotoEffect.ShadowColor, "ShadowDirection", PhotoEffect.ShadowDirection,
                                   "ShadowSize", PhotoEffect.ShadowSize, "ShadowSpread", PhotoEffect.ShadowSpread, "EnableShadow", PhotoEffect.EnableShadow)
                ' These three ends close Shadow, PhotoEffects and the root, in that order.
                w.WriteEndElement()
                w.WriteEndElement()
                w.WriteEndElement()
            End Using

            ' This stamping runs only after the Using block has written and closed the file. If
            ' writing throws, the Catch is taken and the watermarks keep their old SettingName.
            For Each WM As Watermark In Marks
                WM.SettingName = SettingName
            Next
            ' The Contains check keeps LoadedSettings free of duplicates when an existing setting
            ' is saved again under the same name.
            If Not LoadedSettings.Contains(SettingName) Then LoadedSettings.Add(SettingName)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one element per name and value pair. Enums go as numbers, Booleans as True/False,
    ''' colours as "#AARRGGBB" and numbers in the current culture, as LoadSetting's CInt, CDbl,
    ''' CBool and ColorConverter read them.
    ''' </summary>
    Private Shared Sub WriteSettingValues(ByVal w As XmlWriter, ByVal ParamArray NamesAndValues() As Object)
        ' The loop steps by 2 so that i is a name and i + 1 its value. With the bound Length - 2,
        ' an odd trailing name is ignored: 5 items give i = 0 and 2 only.
        For i As Integer = 0 To NamesAndValues.Length - 2 Step 2
            Dim Value As Object = NamesAndValues(i + 1)
            ' A boxed enum's ToString would give the member name; CInt turns it into its number
            ' first.
            If TypeOf Value Is [Enum] Then Value = CInt(Value)
            ' WriteElementString escapes the text, so values holding <, > or & still produce valid
            ' XML.
            w.WriteElementString(CStr(NamesAndValues(i)), Value.ToString)
        Next
    End Sub

    Private Sub mniAddSavedWatermark_Click(sender As Object, e As RoutedEventArgs) Handles mniAddSavedWatermark.Click, mniAddSaveWateMarks.Click
        Try
            ' The same gate as the QR code menu: when no more watermarks may be added, the
            ' pro-feature notice is shown instead of the dialog.
            If CheckToAddWatermark() Then
                Dim SettingsWindow As New LoadSettings
                SettingsWindow.Owner = Me
                ' ShowDialog returns a nullable Boolean, and only True counts, so a cancelled or
                ' closed window loads nothing.
                If SettingsWindow.ShowDialog() = True Then
                    LoadSetting(SettingsWindow.Setting)
                    ' A setting is recorded once, however often it is loaded.
                    If Not LoadedSettings.Contains(SettingsWindow.Setting) Then LoadedSettings.Add(SettingsWindow.Setting)
                End If
            Else
                ProFeatureLimitation(Phrases("196"))
            End If
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub mnuExportSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuExportSettings.Click
        Try
            Dim ExportWindow As New ImportSettings
            ExportWindow.Owner = Me
            ' The same ImportSettings window serves both directions; this handler passes 2 and the
            ' import handler passes 1.
            ExportWindow.ImportType = 2
            ' The source comes first and the target second: here the app's SettingsDir is copied
            ' to the folder typed in the window, and "562" is passed along as a phrase key.
            If ExportWindow.ShowDialog() = True Then CopySettingsFiles(SettingsDir, ExportWindow.txtDirectory.Text, "562")
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub mnuImportWatermarkSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuImportWatermarkSettings.Click
        Try
            Dim ImportWindow As New ImportSettings
            ImportWindow.Owner = Me
            ImportWindow.ImportType = 1
            ' The arguments are mirrored from the export: the chosen folder is the source and
            ' SettingsDir the target, with phrase key "563".
            If ImportWindow.ShowDialog() = True Then CopySettingsFiles(ImportWindow.txtDirectory.Text, SettingsDir, "563")
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

End Class
