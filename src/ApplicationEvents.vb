' Runs the program as a single-instance WPF application hosted by the Visual Basic application
' framework. Main logs unhandled exceptions and runs ApplicationEvents, whose OnStartup runs
' WpfApp and returns False so the Windows Forms model never starts. Later launches reach
' StartupNextInstance, which passes their arguments to the existing main window.
Imports System.Configuration.Install
Imports System.Windows
Imports System.Runtime.CompilerServices

Public Class Startup
    <STAThread()> Public Shared Sub Main(args As String())
        ' The handler also logs exceptions from other threads and is removed only after Run
        ' returns.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf DomainExceptionHandler
        Try
            Dim eventsClass As New ApplicationEvents
            eventsClass.Run(args)
        Catch ex As Exception
            uMark5.Main.LogError(ex)
        Finally
            RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf DomainExceptionHandler
        End Try
    End Sub

    Public Shared Sub DomainExceptionHandler(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception
        ' CType throws if the exception object is not an Exception.
        ex = CType(e.ExceptionObject, Exception)
        uMark5.Main.LogError(ex)
    End Sub
End Class

Public Class ApplicationEvents
    Inherits Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

    Private app As WpfApp

    Public Sub New()
        MyBase.New()
        ' A second launch raises StartupNextInstance in this process instead of running on its
        ' own.
        Me.IsSingleInstance = True
    End Sub

    Protected Overrides Function OnStartup(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
        ' Create the WPF app and startup form
        app = New WpfApp
        ' Run blocks until the WPF application exits.
        app.Run()
        ' Don't start the VB.NET Windows application model
        Return False
    End Function

    Private Sub ApplicationEvents_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
        ' The event comes on a worker thread; the windows belong to the WPF application's thread.
        If Not app.Dispatcher.CheckAccess() Then
            ' Invoke blocks the worker thread until the re-entered call finishes on the dispatcher
            ' thread.
            app.Dispatcher.Invoke(Sub() ApplicationEvents_StartupNextInstance(sender, e))
            Exit Sub
        End If
        If e.CommandLine.Count > 0 Then
            e.BringToForeground = True
            Dim arguments(e.CommandLine.Count - 1) As String
            For i As Integer = 0 To e.CommandLine.Count - 1
                arguments(i) = e.CommandLine(i)
            Next
            Dim mainWin As New MainWindow
            If Not System.Windows.Application.Current.MainWindow Is Nothing Then
                mainWin = CType(System.Windows.Application.Current.MainWindow, MainWindow)
            End If
            ' When adding is refused, the flag ensures the limit message appears at most once per
            ' run.
            If mainWin.CheckToAddImage() Then
                mainWin.AddImages(arguments)
            Else
                If Not ExplorerImageAmountMsg Then
                    ProFeatureLimitation(General.Phrases("195"))
                    ExplorerImageAmountMsg = True
                    Exit Sub
                End If
            End If
        End If
    End Sub
End Class

Public Class WpfApp
    Inherits System.Windows.Application

    Private Sub WpfApp_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
        ' Create and show the app's main form
        General.ReadLanguage()
        General.LangCulture = General.GetLangCultureFromLang()
        SetFirstRunRegistry()
        CheckLicense()
        MoveSettings()
        Dim mainWin = New MainWindow
        ' Show the splash screen.
        Dim splashWindow As New Splash
        ' The splash is shown modally only when unregistered; if activation is still missing
        ' afterwards, End terminates the process.
        If Not IsRegistered Then
            splashWindow.ShowDialog()
        End If
        If Not IsActivated Then
            End
        End If
        mainWin.Show()
        General.DoEvents()

        If e.Args.Length > 0 Then
            If Mode <> "Free" Then
                mainWin.AddImages(e.Args)
            Else
                ' The check is made once before adding, so with 49 items every argument is added,
                ' even if that passes 50.
                If mainWin.lstImages.Items.Count < 50 Then
                    mainWin.AddImages(e.Args)
                Else
                    If Not ExplorerImageAmountMsg Then
                        ProFeatureLimitation(General.Phrases("195"))
                        ExplorerImageAmountMsg = True
                        Exit Sub
                    End If
                End If
            End If
        End If
    End Sub
End Class
