Imports System.IO
Imports Xunit

Public Class SettingsFilesTests
    ''' <summary>
    ''' OldDir is the Settings folder beside the program's base directory, and UserDir is
    ''' uMark\Settings under the user's roaming application data.
    ''' </summary>
    Private ReadOnly OldDir As String = AppDomain.CurrentDomain.BaseDirectory & "Settings\"
    Private ReadOnly UserDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\uMark\Settings\"

    <Fact>
    Public Sub MoveSettingsMovesOldFilesToTheUserFolder()
        ' The random name keeps the test away from any real settings file of the user.
        Dim Name As String = "movetest-" & Guid.NewGuid.ToString("N") & ".ucs"
        Directory.CreateDirectory(OldDir)
        File.WriteAllText(OldDir & Name, "<Watermarklist />")
        Try
            ' A moved file must appear in UserDir with the same content and be gone from OldDir,
            ' which makes this a move and not a copy.
            Main.MoveSettings()
            Assert.True(File.Exists(UserDir & Name))
            Assert.Equal("<Watermarklist />", File.ReadAllText(UserDir & Name))
            Assert.False(File.Exists(OldDir & Name))
        Finally
            File.Delete(UserDir & Name)
            File.Delete(OldDir & Name)
            Directory.Delete(OldDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub MoveSettingsWithoutOldFolderDoesNothing()
        If Directory.Exists(OldDir) Then Directory.Delete(OldDir, True)
        ' -1 stands for "no user folder", so the test also fails if MoveSettings creates that
        ' folder when there is nothing to move.
        Dim Before As Integer = If(Directory.Exists(UserDir), Directory.GetFiles(UserDir).Length, -1)
        Main.MoveSettings()
        Assert.Equal(Before, If(Directory.Exists(UserDir), Directory.GetFiles(UserDir).Length, -1))
    End Sub
End Class
