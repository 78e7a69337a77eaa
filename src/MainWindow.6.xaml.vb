Imports uMark.Solution
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Friend Sub AddEffects(ByVal Effects As PhotoEffects, ByVal Refresh As Boolean)
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

    Friend Sub addFilter(ByVal Refresh As Boolean)
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

    Private Sub LoadCopyrightData()
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

    Private Sub SaveCopyrightData()
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

    Private Sub Copyright_DoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

    Private Sub Copyright_Checked(sender As Object, e As RoutedEventArgs)
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

    Private Sub Copyright_UnChecked(sender As Object, e As RoutedEventArgs)
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

    Private Sub mniAddFilter_Click(sender As Object, e As RoutedEventArgs) Handles mniAddFilter.Click, mniAddFilter2.Click
        ' GAP: The shape, QR code, borders and shadow, filter and copyright windows
    End Sub

End Class
