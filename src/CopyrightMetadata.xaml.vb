Imports System.Windows

Public Class CopyrightMetadata
    Inherits Window
    ' GAP: The shape, QR code, borders and shadow, filter and copyright windows

    Public CopyRightData As CopyRight

End Class
