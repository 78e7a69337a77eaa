Imports System.Windows

Public Class ShapeSettings
    Inherits Window
    ' GAP: The shape, QR code, borders and shadow, filter and copyright windows

    Public Shared Instance As New ShapeSettings
    Public WShape As Watermark

End Class
