' Lets the user copy an error text to the clipboard or post it to a web handler, together with a
' trimmed, lower-cased email. All user messages are looked up by key in General.Phrases. A failed
' post and a reply of "0" show the same notice.
Imports System.Net
Imports System.Text
Imports System.Collections.Specialized

Public Class ErrorWindow
    Private Sub btnCopyToClipBoard_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCopyToClipBoard.Click
        My.Computer.Clipboard.SetText(txtErrorMesage.Text)
        MsgBox(General.Phrases.Item("230"))
    End Sub

    Private Sub btnSendErrormesage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnSendErrormesage.Click
        ' The upload runs synchronously on this thread, so the button stays disabled for that
        ' time; the Finally block re-enables it and resets the cursor on every path.
        btnSendErrormesage.IsEnabled = False
        Me.Cursor = System.Windows.Input.Cursors.Wait

        Dim email As String = txtEmail.Text.Trim.ToLower

        Using client As New WebClient()
            Try

                Dim values As NameValueCollection = New NameValueCollection()
                values.Add("err", txtErrorMesage.Text)
                values.Add("email", email)
                values.Add("p", "2")
                Dim response = client.UploadValues("http://www.errorreports.example/PostError.ashx", "POST", values)
                Dim Reply As String = (New UTF8Encoding).GetString(response)
                ' Only the exact reply "0" counts as failure; any other reply is taken as success
                ' and closes the window.
                If Reply = "0" Then
                    ShowSendingErrorMessageBox()
                Else
                    MsgBox(General.Phrases.Item("228"))
                    Me.Close()
                End If
            Catch ex As Exception
                ' Network or server exceptions show the same notice as a "0" reply and leave the
                ' window open, so the user can retry.
                ShowSendingErrorMessageBox()
            Finally

                btnSendErrormesage.IsEnabled = True
                Me.Cursor = System.Windows.Input.Cursors.Arrow
            End Try
        End Using

    End Sub

    Private Sub ShowSendingErrorMessageBox()
        MsgBox(General.Phrases.Item("226"))
    End Sub
End Class
