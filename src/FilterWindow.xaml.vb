Imports System.Windows

Public Class FilterWindow
    Inherits Window
    ' GAP: The shape, QR code, borders and shadow, filter and copyright windows

    Public Shared Instance As New FilterWindow

End Class
