Imports uMark.Solution
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects

Partial Public Class MainWindow
    Inherits System.Windows.Window

   

End Class
