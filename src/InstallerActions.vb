' Installer actions that the setup runtime finds through RunInstaller(True). After install and
' after uninstall, each handler opens a web page with Process.Start, which hands the address to
' the default browser. Before uninstall, a settings XML file sitting beside the installed assembly
' is deleted.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Diagnostics
Imports System.IO

<RunInstaller(True)> _
Public Class InstallerActions
    Inherits Installer

    Private components As IContainer
    <DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    <DebuggerStepThrough> _
    Private Sub InitializeComponent()
        components = New Container()
    End Sub
    Public Sub New()
        MyBase.New()
        Call InitializeComponent()
    End Sub

    Private Sub InstallerActions_AfterInstall(sender As Object, e As InstallEventArgs) Handles Me.AfterInstall
        Process.Start("http://www.landaren.com/Products/uMark/AfterInstall.aspx")
    End Sub
    Private Sub InstallerActions_AfterUninstall(sender As Object, e As InstallEventArgs) Handles Me.AfterUninstall
        Process.Start("http://www.landaren.com/Products/uMark/Uninstall.aspx")
    End Sub

    Private Sub InstallerActions_BeforeUninstall(sender As Object, e As InstallEventArgs) Handles Me.BeforeUninstall
        Dim AssemblyPath As String = Context.Parameters("AssemblyPath")
        ' Cuts the AssemblyPath parameter back to its folder by dropping everything from the last
        ' backslash, so C:\App\x.exe becomes C:\App. Running before uninstall means that folder
        ' still exists here.
        AssemblyPath = AssemblyPath.Substring(0, AssemblyPath.LastIndexOf("\"))

        If File.Exists(AssemblyPath & "\OutputSettings.xml") Then
            File.Delete(AssemblyPath & "\OutputSettings.xml")
        End If
    End Sub
End Class
