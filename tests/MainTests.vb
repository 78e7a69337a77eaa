Imports System.Configuration.Install
Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Public Class MainTests
    ''' <summary>
    ''' This is the program's own key under HKEY_CURRENT_USER, so these tests read and write the
    ''' same values the application uses.
    ''' </summary>
    Private Const KeyPath As String = "Software\Landaren\uMark 5"

    <Fact>
    Public Sub StoredKeyLeavesTheFreeEditionInForce()
        ' CheckLicense finds the stored name and key, but LicenseService.Validate always returns
        ' False. The program must therefore stay in "Free" mode, neither registered nor activated.
        Main.SetRegValue(Registry.CurrentUser, KeyPath, "ClientName", "Someone")
        Main.SetRegValue(Registry.CurrentUser, KeyPath, "LicenseKey", "ABCD-1234-EFGH-5678")
        Try
            Main.CheckLicense()
            Assert.Equal("Free", Main.Mode)
            Assert.False(Main.IsRegistered)
            Assert.False(Main.IsActivated)
        Finally
            Main.DeleteRegValue(Registry.CurrentUser, KeyPath, "ClientName")
            Main.DeleteRegValue(Registry.CurrentUser, KeyPath, "LicenseKey")
        End Try
    End Sub

    <Fact>
    Public Sub RegistryValuesRoundTrip()
        Main.SetRegValue(Registry.CurrentUser, KeyPath, "TestValue", "42")
        Assert.Equal("42", Main.GetRegValue(Registry.CurrentUser, KeyPath, "TestValue"))
        Main.DeleteRegValue(Registry.CurrentUser, KeyPath, "TestValue")
        ' Once a value is deleted, the test accepts either Nothing or an empty string from
        ' GetRegValue.
        Assert.True(String.IsNullOrEmpty(Main.GetRegValue(Registry.CurrentUser, KeyPath, "TestValue")))
    End Sub

    <Fact>
    Public Sub ExplorerEntryIsAddedAndRemoved()
        Const CommandKey As String = "Software\Classes\SystemFileAssociations\image\shell\uMark\command"
        ' AddToExplorer must set "Add" to "1" and write a default value ("" name) on the shell
        ' command key. That value holds the quoted exe path followed by a quoted "%1".
        ' RemoveFromExplorer must set "Add" back to "0" and delete the command key, which makes
        ' OpenSubKey return Nothing.
        Main.AddToExplorer()
        Assert.Equal("1", Main.GetRegValue(Registry.CurrentUser, KeyPath, "Add"))
        Assert.Contains("uMark5.exe"" ""%1""", Main.GetRegValue(Registry.CurrentUser, CommandKey, ""))
        Main.RemoveFromExplorer()
        Assert.Equal("0", Main.GetRegValue(Registry.CurrentUser, KeyPath, "Add"))
        Assert.Null(Registry.CurrentUser.OpenSubKey(CommandKey))
    End Sub

    ''' <summary>
    ''' OnBeforeUninstall is Protected in Installer, so a nested subclass exposes it. It is called
    ''' with an empty saved-state Hashtable.
    ''' </summary>
    Private Class UninstallerUnderTest
        Inherits InstallerActions
        Public Sub RunBeforeUninstall()
            OnBeforeUninstall(New Hashtable)
        End Sub
    End Class

    <Fact>
    Public Sub BeforeUninstallDeletesOutputSettings()
        ' The "N" format gives 32 hex digits without dashes, so each run gets its own temporary
        ' folder.
        Dim folder As String = Path.Combine(Path.GetTempPath, "umark-uninstall-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "OutputSettings.xml"), "<OutputSettings />")
        Dim installer As New UninstallerUnderTest
        installer.Context = New InstallContext()
        ' The uninstaller finds the settings folder from AssemblyPath. OutputSettings.xml placed
        ' beside that path must therefore be gone after the uninstall runs.
        installer.Context.Parameters("AssemblyPath") = folder & "\uMark5.exe"
        installer.RunBeforeUninstall()
        Assert.False(File.Exists(Path.Combine(folder, "OutputSettings.xml")))
        Directory.Delete(folder, True)
    End Sub
End Class
