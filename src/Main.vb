Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Program-wide state: the edition, the licence, the registry helpers and the error log.
''' </summary>
Module Main

    Private Const RegistryKeyPath As String = "Software\Landaren\uMark 5"
    Private Const ExplorerKeyPath As String = "Software\Classes\SystemFileAssociations\image\shell\uMark"

    ''' <summary>
    ''' "Free" or "Pro". Only a licence that the licence server accepts makes it "Pro".
    ''' </summary>
    Public Mode As String = "Free"
    Public IsRegistered As Boolean
    Public IsActivated As Boolean
    Public FirstRun As Boolean
    Public ClientName As String = ""
    Public SelectedFilter As Filter = Filter.None
    Public ImageAmountMsg As Boolean
    Public ExplorerImageAmountMsg As Boolean

    ''' <summary>
    ''' Same rules as MainWindow.GetRegValue: the subkey is created when missing, and any error
    ''' gives "".
    ''' </summary>
    Public Function GetRegValue(ByVal HKey As RegistryKey, ByVal SubKey As String, ByVal ValueName As String) As String
        Try
            Using rk As RegistryKey = HKey.CreateSubKey(SubKey)
                Return CStr(rk.GetValue(ValueName))
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Sub SetRegValue(ByVal HKey As RegistryKey, ByVal SubKey As String, ByVal ValueName As String, ByVal Value As String)
        Using rk As RegistryKey = HKey.CreateSubKey(SubKey)
            rk.SetValue(ValueName, Value)
        End Using
    End Sub

    ''' <summary>
    ''' A value that is already absent is skipped.
    ''' </summary>
    Public Sub DeleteRegValue(ByVal HKey As RegistryKey, ByVal SubKey As String, ByVal ValueName As String)
        Using rk As RegistryKey = HKey.CreateSubKey(SubKey)
            rk.DeleteValue(ValueName, False)
        End Using
    End Sub

    ''' <summary>
    ''' Appends the error to error.log in the per-user folder and shows it in the error window.
    ''' </summary>
    Public Sub LogError(ByVal ex As Exception)
        Dim Report As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " uMark " & Mode & vbCrLf & ex.ToString & vbCrLf
        Try
            Dim LogFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "uMark")
            Directory.CreateDirectory(LogFolder)
            File.AppendAllText(Path.Combine(LogFolder, "error.log"), Report)
            Dim ErrWindow As New ErrorWindow
            ErrWindow.txtErrorMesage.Text = Report
            ErrWindow.ShowDialog()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Asks the licence server about the registration stored in the registry. Without its yes the
    ''' program stays the free edition.
    ''' </summary>
    Public Sub CheckLicense()
        Dim StoredName As String = GetRegValue(Registry.CurrentUser, RegistryKeyPath, "ClientName")
        Dim StoredKey As String = GetRegValue(Registry.CurrentUser, RegistryKeyPath, "LicenseKey")
        Mode = "Free"
        IsRegistered = False
        If String.IsNullOrEmpty(StoredName) Or String.IsNullOrEmpty(StoredKey) Then Exit Sub
        Try
            If New Landaren.LicenseService().Validate(StoredName, StoredKey) Then
                Mode = "Pro"
                IsRegistered = True
                IsActivated = True
                ClientName = StoredName
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' FirstRun is True only when the registry holds no record of an earlier start.
    ''' </summary>
    Public Sub SetFirstRunRegistry()
        FirstRun = String.IsNullOrEmpty(GetRegValue(Registry.CurrentUser, RegistryKeyPath, "FirstRun"))
        If FirstRun Then
            SetRegValue(Registry.CurrentUser, RegistryKeyPath, "FirstRun", "0")
        End If
    End Sub

    ''' <summary>
    ''' Adds "Watermark with uMark" to the explorer menu of image files; it starts this program with
    ''' the file.
    ''' </summary>
    Public Sub AddToExplorer()
        Try
            Dim ExePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "uMark5.exe")
            SetRegValue(Registry.CurrentUser, ExplorerKeyPath, "", "Watermark with uMark")
            SetRegValue(Registry.CurrentUser, ExplorerKeyPath & "\command", "", """" & ExePath & """ ""%1""")
            SetRegValue(Registry.CurrentUser, RegistryKeyPath, "Add", "1")
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Public Sub RemoveFromExplorer()
        Try
            Registry.CurrentUser.DeleteSubKeyTree(ExplorerKeyPath, False)
            SetRegValue(Registry.CurrentUser, RegistryKeyPath, "Add", "0")
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    Public Sub ProFeatureLimitation(ByVal Message As String)
        Dim ProWindow As New ProFeature
        ProWindow.lblWarning.Text = Message
        ProWindow.ShowDialog()
    End Sub

    ''' <summary>
    ''' Turns a macro date format such as "%d-%m-%Y" into a .NET one ("dd-MM-yyyy"). Other letters
    ''' and format characters are escaped, so they stay as written.
    ''' </summary>
    Public Function GetDateFormatFromMacro(ByVal Macro As String) As String
        Dim Result As New System.Text.StringBuilder
        Dim i As Integer = 0
        While i < Macro.Length
            Dim ch As Char = Macro(i)
            If ch = "%"c And i + 1 < Macro.Length Then
                i += 1
                Select Case Macro(i)
                    Case "d"c : Result.Append("dd")
                    Case "m"c : Result.Append("MM")
                    Case "b"c : Result.Append("MMM")
                    Case "B"c : Result.Append("MMMM")
                    Case "y"c : Result.Append("yy")
                    Case "Y"c : Result.Append("yyyy")
                    Case "a"c : Result.Append("ddd")
                    Case "A"c : Result.Append("dddd")
                    Case "H"c : Result.Append("HH")
                    Case "I"c : Result.Append("hh")
                    Case "M"c : Result.Append("mm")
                    Case "S"c : Result.Append("ss")
                    Case "p"c : Result.Append("tt")
                    Case Else : Result.Append("\"c).Append(Macro(i))
                End Select
            ElseIf Char.IsLetter(ch) Or "/:'""\%.".IndexOf(ch) >= 0 Then
                Result.Append("\"c).Append(ch)
            Else
                Result.Append(ch)
            End If
            i += 1
        End While
        Return Result.ToString
    End Function

    ''' <summary>
    ''' The per-user settings folder (the same as MainWindow.SettingsDir), created when missing.
    ''' </summary>
    Private Function UserSettingsDir() As String
        Dim SettingsPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\uMark\Settings\"
        Directory.CreateDirectory(SettingsPath)
        Return SettingsPath
    End Function

    ''' <summary>
    ''' Moves the .ucs files that an earlier version kept in the program's Settings folder into the
    ''' per-user settings folder. Files already there are skipped. A source that can't be deleted
    ''' (a program folder without write access) stays behind as a copy.
    ''' </summary>
    Public Sub MoveSettings()
        Try
            Dim OldDir As String = AppDomain.CurrentDomain.BaseDirectory & "Settings\"
            If Not Directory.Exists(OldDir) Then Exit Sub
            Dim OldFiles As String() = Directory.GetFiles(OldDir, "*.ucs")
            If OldFiles.Length = 0 Then Exit Sub
            Dim NewDir As String = UserSettingsDir()
            For Each OldFile As String In OldFiles
                Dim NewFile As String = NewDir & Path.GetFileName(OldFile)
                If Not File.Exists(NewFile) Then
                    File.Copy(OldFile, NewFile)
                    Try
                        File.Delete(OldFile)
                    Catch
                    End Try
                End If
            Next
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Offers the older version's settings folder and copies its .ucs files into the per-user
    ''' settings folder; LoadSetting reads their old layout.
    ''' </summary>
    Public Sub ImportOldSettings()
        Try
            Dim ImportWindow As New ImportSettings
            ImportWindow.ImportType = 0
            ImportWindow.txtDirectory.Text = GetRegValue(Registry.CurrentUser, "Software\Landaren\uMark Pro", "InstallPath") & "\Settings"
            If ImportWindow.ShowDialog() = True Then CopySettingsFiles(ImportWindow.txtDirectory.Text, UserSettingsDir(), "563")
        Catch ex As Exception
            LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every .ucs file of FromDir into ToDir, replacing files of the same name, and says how
    ''' many (DonePhrase followed by the count), or that a folder does not exist.
    ''' </summary>
    Friend Sub CopySettingsFiles(ByVal FromDir As String, ByVal ToDir As String, ByVal DonePhrase As String)
        If Not Directory.Exists(FromDir) Or Not Directory.Exists(ToDir) Then
            MsgBox(General.Phrases("564") & " " & If(Directory.Exists(FromDir), ToDir, FromDir), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Dim SettingFiles As String() = Directory.GetFiles(FromDir, "*.ucs")
        For Each SettingFile As String In SettingFiles
            File.Copy(SettingFile, Path.Combine(ToDir, Path.GetFileName(SettingFile)), True)
        Next
        MsgBox(General.Phrases(DonePhrase) & " " & SettingFiles.Length, MsgBoxStyle.Information)
    End Sub

End Module
