Imports System.Windows

Public Class QRWindowSettings
    Inherits Window
    ' GAP: The shape, QR code, borders and shadow, filter and copyright windows

    Public Shared Instance As New QRWindowSettings
    Public WQRMark As Watermark

    Public Sub LoadEXIFTags()
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

End Class
