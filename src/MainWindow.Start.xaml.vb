Imports System.IO
Imports System.Linq
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Start (button, menu, Ctrl+S): asks for the output options, then shows every checked image in
    ''' turn and saves its render in its output folder and format, or as a page of uMark.pdf. A failed
    ''' image is counted and its list row's Tag holds the reason. sender and e are not read.
    ''' </summary>
    Private Sub btnStart_Click(sender As Object, e As RoutedEventArgs) Handles btnStart.Click, mnuStartWatermarking.Click
        Try
            ' Ctrl+S and the menu item reach here while Start is off (no image, or a run going on).
            If Not btnStart.IsEnabled Then Exit Sub
            OutputFormat.Owner = Me
            OutputFormat.ShowDialog()
            If Not OutputFormat.Accepted Then Exit Sub
            DisableControls()
            WaterMarkInProgress = True
            FailedImages = 0
            SuccessiveFailed = 0
            OutputImages = ""
            doc = Nothing
            Dim Saved As Integer = 0
            Dim TempFolder As String = System.Environment.GetEnvironmentVariable("temp") & "\uMark\"

            For i As Integer = 0 To lstImages.Items.Count - 1
                Dim Row As ListBoxItem = lstImages.Items(i)
                Dim stf As StackPanel = Row.Content
                If Not CType(stf.Children(0), CheckBox).IsChecked Then Continue For
                Dim ImgPath As String = CType(stf.Children(2), Label).Content
                Try
                    If Not File.Exists(ImgPath) Then Throw New FileNotFoundException(Phrases("293") & ImgPath)
                    ' lstImages_SelectionChanged keeps out during the run, so the image is shown here.
                    lstImages.SelectedIndex = i
                    SetCurrentImage()
                    imgPreview.Tag = ImgPath
                    MakeFilterImage()
                    RefreshWatermarks()
                    General.DoEvents()

                    Dim OutDir As String = InputImageList.Find(Function(Source) Source.ImageDirectory = Path.GetDirectoryName(ImgPath)).OutputDirectory
                    Directory.CreateDirectory(OutDir)
                    Dim Ext As String = If(OutputFormat.Extension = "", Path.GetExtension(ImgPath), OutputFormat.Extension).ToLower
                    Dim FileName As String = Path.Combine(OutDir, Path.GetFileNameWithoutExtension(ImgPath) & Ext)
                    Dim WithCopyright As Boolean = CopyrightData IsNot Nothing AndAlso CopyrightData.Enabled AndAlso
                        {".jpg", ".jpeg", ".tif", ".tiff"}.Contains(Ext)
                    If Ext = ".pdf" Then
                        ' A PDF page is made from a temporary JPEG of the render.
                        Directory.CreateDirectory(TempFolder)
                        FileName = TempFolder & "page" & i & ".jpg"
                        Ext = ".jpg"
                    End If

                    ' The image at its own pixel size with its borders and shadow room, as CanvasPreview lays it out.
                    CanvasOuter.UpdateLayout()
                    Dim Rendered As BitmapSource = getImageFromControl(CanvasOuter, Ext, OutputFormat.Quality, If(WithCopyright, "", FileName),
                        CInt(CanvasPreview.ActualWidth), CInt(CanvasPreview.ActualHeight))
                    If WithCopyright Then SaveWithCopyright(Rendered, Ext, FileName)
                    If OutputFormat.Extension = ".pdf" Then AddPdfPage(FileName, OutDir)

                    Saved += 1
                    SuccessiveFailed = 0
                    Row.Tag = Nothing
                    OutputImages &= FileName & vbCrLf
                Catch ex As Exception
                    FailedImages += 1
                    SuccessiveFailed += 1
                    Row.Tag = ex.Message
                End Try
            Next

            If doc IsNot Nothing Then
                doc.Close()
                PDFFileStream.Close()
                doc = Nothing
            End If
            MsgBox(Phrases("589") & " " & Saved & vbCrLf & Phrases("590") & " " & FailedImages, MsgBoxStyle.Information)
        Catch ex As Exception
            LogError(ex)
        Finally
            If WaterMarkInProgress Then
                WaterMarkInProgress = False
                EnableControls()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Encodes the render as JPEG or TIFF with the copyright data in its metadata.
    ''' </summary>
    Private Sub SaveWithCopyright(ByVal Rendered As BitmapSource, ByVal Ext As String, ByVal FileName As String)
        Dim IsJpeg As Boolean = Ext.StartsWith(".jp")
        Dim Metadata As New BitmapMetadata(If(IsJpeg, "jpg", "tiff"))
        Metadata.Author = New ReadOnlyCollection(Of String)({CopyrightData.Author})
        Metadata.Copyright = CopyrightData.Copyright
        Metadata.Title = CopyrightData.Title
        Metadata.Comment = CopyrightData.Comment
        Dim Encoder As BitmapEncoder = New TiffBitmapEncoder
        If IsJpeg Then Encoder = New JpegBitmapEncoder With {.QualityLevel = OutputFormat.Quality}
        Encoder.Frames.Add(BitmapFrame.Create(Rendered, Nothing, Metadata, Nothing))
        Using Stream As New FileStream(FileName, FileMode.Create)
            Encoder.Save(Stream)
        End Using
    End Sub

    ''' <summary>
    ''' Adds the JPEG as a page of its own size to uMark.pdf, which the first page opens in the output
    ''' folder of its image.
    ''' </summary>
    Private Sub AddPdfPage(ByVal JpegFile As String, ByVal OutDir As String)
        Dim Page As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(File.ReadAllBytes(JpegFile))
        If doc Is Nothing Then
            PDFFileStream = New FileStream(Path.Combine(OutDir, "uMark.pdf"), FileMode.Create)
            doc = New iTextSharp.text.Document
            iTextSharp.text.pdf.PdfWriter.GetInstance(doc, PDFFileStream)
            doc.Open()
        End If
        doc.SetPageSize(New iTextSharp.text.Rectangle(Page.Width, Page.Height))
        doc.NewPage()
        Page.SetAbsolutePosition(0, 0)
        doc.Add(Page)
    End Sub

End Class
