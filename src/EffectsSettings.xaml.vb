Imports System.Windows

Public Class EffectsSettings
    Inherits Window
    ' GAP: The shape, QR code, borders and shadow, filter and copyright windows

    Public Shared Instance As New EffectsSettings
    Public PhotoEffect As PhotoEffects

End Class
