Imports System.Windows

''' <summary>
''' Chooses Main.SelectedFilter. The list holds every value of Filter in order, so an item's index is its value.
''' </summary>
Public Class FilterWindow
    Inherits Window

    Public Shared Instance As New FilterWindow

    Public Sub New()
        InitializeComponent()
        For Each F As Filter In [Enum].GetValues(GetType(Filter))
            lstFilters.Items.Add(If(F = Filter.None, General.Phrases("536"), F.ToString))
        Next
        SetLanguage()
    End Sub

    Private Sub SetLanguage()
        If General.Lang <> "en" Then
            Me.Title = General.Phrases("535")
            btnOK.Content = General.Phrases("99")
            btnCancel.Content = General.Phrases("534")
        End If
    End Sub

    Private Sub FilterWindow_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If IsVisible Then lstFilters.SelectedIndex = CInt(Main.SelectedFilter)
    End Sub

    ''' <summary>
    ''' Filter_KeyDown may show the window without an Owner; the main window is then
    ''' Application.Current.MainWindow.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click, lstFilters.MouseDoubleClick
        Try
            If lstFilters.SelectedIndex < 0 Then Exit Sub
            Main.SelectedFilter = CType(lstFilters.SelectedIndex, Filter)
            Hide()
            CType(If(Owner, System.Windows.Application.Current.MainWindow), MainWindow).addFilter(True)
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Hide()
    End Sub

    Private Sub FilterWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        Hide()
    End Sub

End Class
