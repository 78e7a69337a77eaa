' Reloads one named settings file into the main window. It first removes every watermark row and
' preview label already loaded under that setting name, then reads the .ucs XML file and rebuilds
' the rows from it. Each Watermark element becomes a Watermark object filled field by field and
' passed to AddWaterMarkItem. A SelectedFilter element sets Main.SelectedFilter, a Metadata
' element with value 1 calls LoadCopyrightData, and any other element is read as a border block
' and a shadow block written into PhotoEffect. Two file layouts are accepted, told apart by the
' casing of the root element, and the OldLayout flag chosen there steers how attributes, text,
' transparency and shadow sizes are read.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Drawing
Imports C = System.Drawing.Color
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports WpfColor = System.Windows.Media.Color
Imports FontStyle = System.Drawing.FontStyle
Imports System.Xml
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports Application = System.Windows.Application
Imports System.Linq

Partial Public Class MainWindow


#Region " Fields "
#End Region

#Region " Methods "


    ''' <summary>
    ''' Setting is the bare setting name. It is used both to match Watermark.SettingName on existing
    ''' rows and to build the file name, so the same name must be used for saving and reloading.
    ''' </summary>
    Private Sub LoadSetting(ByVal Setting As String)
        ' The flag is turned off on every load, whether or not the file below exists.
        If SaveLastWatermark Then SaveLastWatermark = False
        Dim OldLayout As Boolean
        ' Matching rows are collected first and removed in a second loop, because removing from
        ' lvWatermarks.Items inside the indexed loop would shift the remaining indices and skip
        ' rows.
        Dim RemoveList As New List(Of System.Windows.Controls.ListViewItem)
        For n As Integer = 0 To lvWatermarks.Items.Count - 1
            Dim item As System.Windows.Controls.ListViewItem = lvWatermarks.Items(n)
            If item.Tag IsNot Nothing Then
                ' Filter, border and copyright rows share the list with watermarks. They are skipped
                ' here so the cast below only sees Watermark tags.
                If TypeOf item.Tag Is Watermark Then
                    ' Only rows created by an earlier load of this same setting are replaced;
                    ' watermarks from other settings stay in the list.
                    If CType(item.Tag, Watermark).SettingName = Setting Then
                        RemoveList.Add(item)
                        ' The preview label is found by the watermark's LabelName and taken off
                        ' the canvas, so the preview does not keep a label whose row is gone.
                        CanvasPreview.Children.Remove(FindLabel(CType(item.Tag, Watermark).LabelName))
                    End If
                End If
            End If
        Next


        ' Removal happens before the file check, so loading a setting whose file is missing still
        ' clears that setting's earlier watermarks.
        For n As Integer = 0 To RemoveList.Count - 1
            lvWatermarks.Items.Remove(RemoveList(n))
        Next
        ' The name is appended directly to SettingsDir, so SettingsDir must already end with a
        ' separator: "settings\" and "Night" give "settings\Night.ucs".
        Dim fileName As String = SettingsDir & Setting & ".ucs"
        If Not File.Exists(fileName) Then Return
        Dim xml As New XmlDocument
        xml.Load(fileName)
        ' Selecting a bare name on the document matches only the root element, and XML names are
        ' case sensitive. "Watermarklist" marks the current layout; "WatermarkList" is tried next
        ' and marks the old layout.
        Dim xNodeWatermarks As XmlNode = xml.SelectSingleNode("Watermarklist")
        OldLayout = False
        If IsNothing(xNodeWatermarks) Then
            xNodeWatermarks = xml.SelectSingleNode("WatermarkList")
            If Not IsNothing(xNodeWatermarks) Then OldLayout = True
        End If

        ' Only direct children of the root are read. Their element name decides which of the four
        ' branches below handles them.
        Dim xNodeList As XmlNodeList = xNodeWatermarks.ChildNodes
        For Each xNode As XmlNode In xNodeList
            If xNode.Name = "Watermark" Then
                Dim typeValue As String
                ' The type is read by attribute position, not by name. It is the first attribute
                ' in the old layout and the second in the current one, so attribute order in the
                ' file matters.
                If OldLayout Then
                    typeValue = xNode.Attributes(0).Value
                Else
                    typeValue = xNode.Attributes(1).Value
                End If

                ' Converting text to an enum goes through the enum's underlying integer type, so
                ' the attribute must hold the numeric value, as "1", not a member name.
                Dim newWatermark = New Watermark(CType(typeValue, WatermarkType))
                newWatermark.SettingName = Setting
                For n As Integer = 0 To xNode.ChildNodes.Count - 1
                    ' Each child of a Watermark element is cast to XmlElement, so every child must
                    ' be an element. Each setting also reads its value from the element's first
                    ' child node, so an element without text cannot be read.
                    Dim xEle As XmlElement = CType(xNode.ChildNodes(n), XmlElement)
                    ' Element names that match no case are skipped silently. Several cases accept
                    ' two spellings so that files written with either name still load.
                    Select Case xEle.Name
                        Case "Text"
                            newWatermark.Text = xEle.ChildNodes(0).Value
                            If OldLayout Then
                                ' Old-layout files store the marker "&hash;" where a space and
                                ' hash sign belong; it is turned back into " #" here.
                                newWatermark.Text = newWatermark.Text.Replace("&hash;", " #")
                            End If
                        Case "Font"
                            ' Font sub-elements are read by position, not by name, in this fixed
                            ' order: family, bold, italic, underline, strikethrough, size. A
                            ' seventh child, if present, supplies IsRelative.
                            newWatermark.FontFamily = xEle.ChildNodes(0).ChildNodes(0).Value
                            newWatermark.FontBold = CBool(xEle.ChildNodes(1).ChildNodes(0).Value)
                            newWatermark.FontItalic = CBool(xEle.ChildNodes(2).ChildNodes(0).Value)
                            newWatermark.FontUnderline = CBool(xEle.ChildNodes(3).ChildNodes(0).Value)
                            newWatermark.FontStrikethrough = CBool(xEle.ChildNodes(4).ChildNodes(0).Value)
                            newWatermark.FontSize = CInt(xEle.ChildNodes(5).ChildNodes(0).Value)
                            If xEle.ChildNodes.Count = 7 Then
                                newWatermark.IsRelative = CBool(xEle.ChildNodes(6).ChildNodes(0).Value)
                            End If
                        Case "LongerSide"
                            newWatermark.LongerSide = CInt(xEle.ChildNodes(0).Value)
                        Case "Shadow"
                            newWatermark.Shadow = CBool(xEle.ChildNodes(0).Value)
                        Case "CreateBW"
                            newWatermark.CreateBW = CBool(xEle.ChildNodes(0).Value)
                        Case "TextAlign", "Alignment"
                            newWatermark.TextAlign = CType(xEle.ChildNodes(0).Value, TextAlignment)

                        Case "ShadowColor"
                            Dim colorText As String = xEle.ChildNodes(0).Value
                            ' Colours come in two text forms. A value starting with "#" goes
                            ' through the WPF ColorConverter. Otherwise it is split on spaces:
                            ' three tokens are ignored, and five tokens give R, G, B and A in
                            ' tokens 1 to 4 as fractions of 1, with the first token not read.
                            If colorText.StartsWith("#") Then
                                newWatermark.ShadowColor = CType(System.Windows.Media.ColorConverter.ConvertFromString(xEle.ChildNodes(0).Value), WpfColor)
                            Else
                                Dim u As String() = colorText.Split(" "c)
                                If u.Count <> 3 Then
                                    If u.Count = 5 Then
                                        Dim R As Double = CDbl(u(1))
                                        Dim G As Double = CDbl(u(2))
                                        Dim B As Double = CDbl(u(3))
                                        Dim A As Double = CDbl(u(4))

                                        ' Each fraction is scaled to a byte, and CByte rounds half
                                        ' to even. For example, "x 1 0.5 0 1" gives R 255, G 128
                                        ' (127.5 rounds to 128), B 0 and A 255. A component above
                                        ' 1 would overflow CByte and raise OverflowException.
                                        newWatermark.ShadowColor = WpfColor.FromArgb(CByte(A * 255), CByte(R * 255), CByte(G * 255), CByte(B * 255))
                                    End If
                                End If
                            End If
                        Case "Color"
                            ' Same two-form colour parsing as ShadowColor, writing to TextColor.
                            Dim colorText As String = xEle.ChildNodes(0).Value
                            If colorText.StartsWith("#") Then
                                newWatermark.TextColor = CType(System.Windows.Media.ColorConverter.ConvertFromString(xEle.ChildNodes(0).Value), WpfColor)
                            Else
                                Dim u As String() = colorText.Split(" "c)
                                If u.Count <> 3 Then
                                    If u.Count = 5 Then
                                        Dim R As Double = CDbl(u(1))
                                        Dim G As Double = CDbl(u(2))
                                        Dim B As Double = CDbl(u(3))
                                        Dim A As Double = CDbl(u(4))

                                        newWatermark.TextColor = WpfColor.FromArgb(CByte(A * 255), CByte(R * 255), CByte(G * 255), CByte(B * 255))
                                    End If
                                End If
                            End If

                        Case "Transparency"
                            If OldLayout Then
                                ' Old-layout files store an opacity fraction that is inverted into
                                ' a percentage: 0.75 becomes 100 - 75 = 25. Current files store
                                ' the integer directly.
                                newWatermark.Transparency = CInt(100 - CDbl(xEle.ChildNodes(0).Value) * 100)
                            Else
                                newWatermark.Transparency = CInt(xEle.ChildNodes(0).Value)
                            End If
                        Case "ShadowDirection"
                            newWatermark.ShadowDirection = CInt(xEle.ChildNodes(0).Value)
                        Case "OutlineThickness"
                            newWatermark.OutlineThickness = CInt(xEle.ChildNodes(0).Value)
                        Case "UseTransParentColor", "UseTransparentColor"
                            newWatermark.UseTransParentColor = CBool(xEle.ChildNodes(0).Value)
                        Case "ShadowDirection"
                            newWatermark.ShadowDirection = CInt(xEle.ChildNodes(0).Value)
                        Case "ProportionalResize"
                            newWatermark.ProportionalResize = CInt(xEle.ChildNodes(0).Value)
                        Case "TextEffect"
                            newWatermark.TextEffect = CType(xEle.ChildNodes(0).Value, TextEffect)
                        Case "OutlineColor"
                            ' Unlike the other colours, OutlineColor accepts only the "#" form
                            ' that ColorConverter understands.
                            newWatermark.OutlineColor = CType(System.Windows.Media.ColorConverter.ConvertFromString(xEle.ChildNodes(0).Value), WpfColor)
                        Case "Rotation"
                            newWatermark.Rotation = CInt(xEle.ChildNodes(0).Value)
                        Case "Position"
                            newWatermark.Position = CType(xEle.ChildNodes(0).Value, WatermarkPosition)
                        Case "PaddingTop"
                            newWatermark.PaddingTop = CInt(xEle.ChildNodes(0).Value)
                        Case "PaddingBottom"
                            newWatermark.PaddingBottom = CInt(xEle.ChildNodes(0).Value)
                        Case "PaddingLeft"
                            newWatermark.PaddingLeft = CInt(xEle.ChildNodes(0).Value)
                        Case "PaddingRight"
                            newWatermark.PaddingRight = CInt(xEle.ChildNodes(0).Value)
                        Case "CustomPositionLeft"
                            newWatermark.CustomPositionLeft = CInt(xEle.ChildNodes(0).Value)
                        Case "CustomPositionTop"
                            newWatermark.CustomPositionTop = CInt(xEle.ChildNodes(0).Value)
                        Case "HTiling"
                            newWatermark.HorizontalTiling = CBool(xEle.ChildNodes(0).Value)
                        Case "HSpacing", "HorizontalSpacing"
                            newWatermark.HorizontalSpacing = CInt(xEle.ChildNodes(0).Value)
                        Case "VTiling"
                            newWatermark.VerticalTiling = CBool(xEle.ChildNodes(0).Value)
                        Case "VSpacing", "VerticalSpacing"
                            newWatermark.VerticalSpacing = CInt(xEle.ChildNodes(0).Value)
                        Case "LogoPath"
                            newWatermark.ImagePath = xEle.ChildNodes(0).Value
                        Case "IsTransparent"
                            newWatermark.IsTransparent = CBool(xEle.ChildNodes(0).Value)
                        Case "TransparentColor"
                            ' Same two-form colour parsing, writing to TransparentColor.
                            Dim colorText As String = xEle.ChildNodes(0).Value
                            If colorText.StartsWith("#") Then
                                newWatermark.TransparentColor = CType(System.Windows.Media.ColorConverter.ConvertFromString(xEle.ChildNodes(0).Value), WpfColor)
                            Else
                                Dim u As String() = colorText.Split(" "c)
                                If u.Count <> 3 Then
                                    If u.Count = 5 Then
                                        Dim R As Double = CDbl(u(1))
                                        Dim G As Double = CDbl(u(2))
                                        Dim B As Double = CDbl(u(3))
                                        Dim A As Double = CDbl(u(4))

                                        newWatermark.TransparentColor = WpfColor.FromArgb(CByte(A * 255), CByte(R * 255), CByte(G * 255), CByte(B * 255))

                                    End If
                                End If
                            End If
                        Case "ResizeWidthByPercent"
                            newWatermark.ResizeWidthByPercent = CBool(xEle.ChildNodes(0).Value)
                        Case "ResizeHeightByPercent"
                            newWatermark.ResizeHeightByPercent = CBool(xEle.ChildNodes(0).Value)
                        Case "Height"
                            newWatermark.Height = CDbl(xEle.ChildNodes(0).Value)
                        Case "Width"
                            newWatermark.Width = CDbl(xEle.ChildNodes(0).Value)
                        Case "Sides"
                            newWatermark.Sides = CInt(xEle.ChildNodes(0).Value)
                        Case "ShapeType"
                            newWatermark.ShapeType = CType(xEle.ChildNodes(0).Value, WatermarkShapeType)
                        Case "GradientType", "GradeintType"
                            newWatermark.GradientType = CType(xEle.ChildNodes(0).Value, WatermarkFill)
                        Case "IsGradient"
                            newWatermark.IsGradient = CBool(xEle.ChildNodes(0).Value)
                        Case "SolidBackground"
                            ' SolidBackground is stored as an integer and inverted into
                            ' IsGradient: "0" gives IsGradient True, and any nonzero value such as
                            ' "1" gives False.
                            newWatermark.IsGradient = Not Convert.ToBoolean(Convert.ToInt32(xEle.ChildNodes(0).Value))
                        Case "ResizeByWidth", "ResizebyWidth"
                            newWatermark.ResizeByWidth = CBool(xEle.ChildNodes(0).Value)
                            ' For image watermarks whose element has no ProportionalResize child,
                            ' a value is derived from ResizeByWidth: 1 when resizing by width,
                            ' otherwise 2. The check looks at the whole element, so it holds
                            ' whether ProportionalResize comes before or after this element.
                            If newWatermark.Type = WatermarkType.Image And xNode.SelectNodes("ProportionalResize").Count = 0 Then
                                If newWatermark.ResizeByWidth Then newWatermark.ProportionalResize = 1 Else newWatermark.ProportionalResize = 2
                            End If
                        Case "ResizeImage", "Resize"
                            newWatermark.ResizeImage = CBool(xEle.ChildNodes(0).Value)
                        Case "ResizeFormat"
                            newWatermark.ResizeFormat = CType(xEle.ChildNodes(0).Value, ResizeType)
                        Case "ResizeHeight"
                            newWatermark.ResizeHeight = CDbl(xEle.ChildNodes(0).Value)
                        Case "ResizeWidth"
                            newWatermark.ResizeWidth = CDbl(xEle.ChildNodes(0).Value)
                        Case "AspectRatio"
                            newWatermark.AspectRatio = CBool(xEle.ChildNodes(0).Value)
                        Case "DontEnlargeSmallImage"
                            newWatermark.DontEnlargeSmallImage = CBool(xEle.ChildNodes(0).Value)
                        Case "SolidColor"
                            ' Same two-form colour parsing, writing to SolidColor.
                            Dim colorText As String = xEle.ChildNodes(0).Value
                            If colorText.StartsWith("#") Then
                                newWatermark.SolidColor = CType(System.Windows.Media.ColorConverter.ConvertFromString(xEle.ChildNodes(0).Value), WpfColor)
                            Else
                                Dim u As String() = colorText.Split(" "c)
                                If u.Count <> 3 Then
                                    If u.Count = 5 Then
                                        Dim R As Double = CDbl(u(1))
                                        Dim G As Double = CDbl(u(2))
                                        Dim B As Double = CDbl(u(3))
                                        Dim A As Double = CDbl(u(4))

                                        newWatermark.SolidColor = WpfColor.FromArgb(CByte(A * 255), CByte(R * 255), CByte(G * 255), CByte(B * 255))
                                    End If
                                End If
                            End If

                        Case "FirstColor"
                            ' Same two-form colour parsing, writing to FirstColor.
                            Dim colorText As String = xEle.ChildNodes(0).Value
                            If colorText.StartsWith("#") Then
                                newWatermark.FirstColor = CType(System.Windows.Media.ColorConverter.ConvertFromString(xEle.ChildNodes(0).Value), WpfColor)
                            Else
                                Dim u As String() = colorText.Split(" "c)
                                If u.Count <> 3 Then
                                    If u.Count = 5 Then
                                        Dim R As Double = CDbl(u(1))
                                        Dim G As Double = CDbl(u(2))
                                        Dim B As Double = CDbl(u(3))
                                        Dim A As Double = CDbl(u(4))

                                        newWatermark.FirstColor = WpfColor.FromArgb(CByte(A * 255), CByte(R * 255), CByte(G * 255), CByte(B * 255))
                                    End If
                                End If
                            End If

                        Case "SecondColor"
                            ' Same two-form colour parsing, writing to SecondColor.
                            Dim colorText As String = xEle.ChildNodes(0).Value
                            If colorText.StartsWith("#") Then
                                newWatermark.SecondColor = CType(System.Windows.Media.ColorConverter.ConvertFromString(xEle.ChildNodes(0).Value), WpfColor)
                            Else
                                Dim u As String() = colorText.Split(" "c)
                                If u.Count <> 3 Then
                                    If u.Count = 5 Then

                                        Dim R As Double = CDbl(u(1))
                                        Dim G As Double = CDbl(u(2))
                                        Dim B As Double = CDbl(u(3))
                                        Dim A As Double = CDbl(u(4))

                                        newWatermark.SecondColor = WpfColor.FromArgb(CByte(A * 255), CByte(R * 255), CByte(G * 255), CByte(B * 255))

                                    End If
                                End If
                            End If
                        Case "IsEnabled"
                            newWatermark.IsEnabled = CBool(xEle.ChildNodes(0).Value)

                    End Select


                Next
                ' The watermark is complete only after all child elements are read, so it is
                ' handed to AddWaterMarkItem once, after the loop.
                AddWaterMarkItem(newWatermark, False)
            ElseIf xNode.Name = "SelectedFilter" Then
                ' The filter is stored as its numeric enum value and then applied through
                ' addFilter.
                Main.SelectedFilter = CType(xNode.ChildNodes(0).Value, Filter)
                addFilter(False)

            ElseIf xNode.Name = "Metadata" Then
                ' Only the value "1" triggers LoadCopyrightData; any other Metadata value is
                ' ignored.
                Select Case xNode.ChildNodes(0).Value
                    Case "1"
                        LoadCopyrightData()


                End Select
            Else
                ' Any other root child is read as an effect block. Its first child holds border
                ' settings and its second child holds shadow settings, both read by position, so
                ' the block must have at least two children.
                Dim ParentNode As XmlNode = xNode
                Dim nodeList As XmlNodeList = xNode.ChildNodes
                For n As Integer = 0 To nodeList(0).ChildNodes.Count - 1
                    Dim e As XmlElement = CType(nodeList(0).ChildNodes(n), XmlElement)
                    Select Case e.Name
                        Case "BorderColor"
                            Dim colorText As String = e.ChildNodes(0).Value
                            If colorText.StartsWith("#") Then
                                ' The parsed border colour is stored in
                                ' PhotoEffect.RightBorderColor only.
                                PhotoEffect.RightBorderColor = CType(System.Windows.Media.ColorConverter.ConvertFromString(e.ChildNodes(0).Value), WpfColor)
                            Else
                                Dim u As String() = colorText.Split(" "c)
                                If u.Count <> 3 Then
                                    If u.Count = 5 Then
                                        Dim R As Double = CDbl(u(1))
                                        Dim G As Double = CDbl(u(2))
                                        Dim B As Double = CDbl(u(3))
                                        Dim A As Double = CDbl(u(4))

                                        PhotoEffect.RightBorderColor = WpfColor.FromArgb(CByte(A * 255), CByte(R * 255), CByte(G * 255), CByte(B * 255))
                                    End If
                                End If
                            End If

                        Case "TopBorderThickness"
                            PhotoEffect.TopBorderThickness = CInt(e.ChildNodes(0).Value)
                        Case "BottomBorderThickness"
                            PhotoEffect.BottomBorderThickness = CInt(e.ChildNodes(0).Value)
                        Case "LeftBorderThickness"
                            PhotoEffect.LeftBorderThickness = CInt(e.ChildNodes(0).Value)
                        Case "RightBorderThickness"
                            PhotoEffect.RightBorderThickness = CInt(e.ChildNodes(0).Value)
                        Case "ApplyWatermarkOnBorder"
                            PhotoEffect.ApplyWatermarkOnBorder = CBool(e.ChildNodes(0).Value)

                    End Select
                Next

                ' The second child of the effect block holds the shadow settings.
                For n As Integer = 0 To nodeList(1).ChildNodes.Count - 1
                    Dim e As XmlElement = CType(nodeList(1).ChildNodes(n), XmlElement)
                    Select Case e.Name
                        Case "ShadowColor"
                            Dim colorText As String = e.ChildNodes(0).Value
                            If colorText.StartsWith("#") Then
                                PhotoEffect.ShadowColor = CType(System.Windows.Media.ColorConverter.ConvertFromString(e.ChildNodes(0).Value), WpfColor)
                                ' Here OldLayout is reset from the colour format: "#" marks the
                                ' current layout and a five-token value marks the old one.
                                ' OldLayout is shared by the whole method, so the change also
                                ' applies to any Watermark element that comes later in the file.
                                OldLayout = False
                            Else
                                Dim u As String() = colorText.Split(" "c)
                                If u.Count <> 3 Then
                                    If u.Count = 5 Then
                                        OldLayout = True
                                        Dim R As Double = CDbl(u(1))
                                        Dim G As Double = CDbl(u(2))
                                        Dim B As Double = CDbl(u(3))
                                        Dim A As Double = CDbl(u(4))

                                        PhotoEffect.ShadowColor = WpfColor.FromArgb(CByte(A * 255), CByte(R * 255), CByte(G * 255), CByte(B * 255))

                                    End If
                                End If
                            End If

                        Case "ShadowDirection"
                            PhotoEffect.ShadowDirection = CInt(e.ChildNodes(0).Value)
                        Case "ShadowSize"
                            ' ShadowSize and ShadowSpread are swapped when OldLayout is set, so
                            ' the result depends on ShadowColor coming before these elements. If
                            ' it does not, the flag from the root name is used.
                            If OldLayout Then
                                PhotoEffect.ShadowSpread = CInt(e.ChildNodes(0).Value)
                            Else
                                PhotoEffect.ShadowSize = CInt(e.ChildNodes(0).Value)
                            End If
                        Case "ShadowSpread"
                            If OldLayout Then
                                PhotoEffect.ShadowSize = CInt(e.ChildNodes(0).Value)
                            Else
                                PhotoEffect.ShadowSpread = CInt(e.ChildNodes(0).Value)
                            End If
                        Case "EnableShadow"
                            PhotoEffect.EnableShadow = CBool(e.ChildNodes(0).Value)

                    End Select
                Next
            End If



        Next

        ' MakeFilterImage is called only when a preview image is loaded; with no image the loaded
        ' settings are kept but nothing is redrawn.
        If Not imgPreview.Source Is Nothing Then
            MakeFilterImage()
        End If


    End Sub


#End Region

End Class
