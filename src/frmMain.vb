''' <summary>
''' The main window. The fill button lists the friends through frmLogin.BindFriends. The check
''' button sends each listed friend the test message; where it does not go through,
''' frmLogin.GetCorpseState reads why from the chat list, the friend moves into the deleted or the
''' blocked group and its remark is marked. Closing this window signs out and ends the program,
''' since frmLogin, the main form, is only hidden after login.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Registration flag read by SendWxMessage. These files hold no registration, so it stays
    ''' False and every test message carries the trailer.
    ''' </summary>
    Public iszc As Boolean

    Private Sub btnFriends_Click(sender As Object, e As EventArgs) Handles btnFriends.Click
        frmLogin.BindFriends()
    End Sub

    Private Sub btnCheck_Click(sender As Object, e As EventArgs) Handles btnCheck.Click
        For Each item As ListViewItem In ListFriend.Items
            If frmLogin.SendWxMessage(item.Text, txtMessage.Text) = False Then
                Dim state As String = frmLogin.GetCorpseState(item.Text)
                If state = "被删除" Then
                    item.Group = ListFriend.Groups("ListViewGroupDelete")
                ElseIf state = "被拉黑" Then
                    item.Group = ListFriend.Groups("ListViewGroupBlack")
                Else
                    Continue For
                End If
                frmLogin.SetRemark(item.Text, item.Name)
            End If
        Next
    End Sub

    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        frmLogin.Logout()
        Application.Exit()
    End Sub
End Class
