Imports mshtml
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' Automates the chat service's web page in the hosted browser by locating elements through their
''' attribute values and posting synthetic keystrokes to the control. A timer polls until the
''' signed-in account's nickname appears, then hides this form and shows frmMain. frmMain relies on
''' the remaining members: BindFriends fills its friend list, SendWxMessage and GetCorpseState
''' send a test message and read back the chat-list status, and SetRemark edits a contact's remark.
''' Everything runs on the UI thread, with Sleep alternating with Application.DoEvents so the page
''' can handle input and re-render between steps.
''' </summary>
Public Class frmLogin

    ''' <summary>
    ''' PostMessage only queues the message and returns without waiting, so the timing between key
    ''' events is set by the callers' sleeps.
    ''' </summary>
    <DllImport("user32.dll")> _
    Private Shared Function PostMessage(ByVal hwnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' Simulates one full keystroke on the browser control: key-down, a 10 ms pause, then key-up,
    ''' both posted to the control's window handle with a zero lParam. Exceptions are swallowed, so
    ''' the keystroke is best-effort.
    ''' </summary>
    Sub PressKey(ByVal key As Keys)
        Const WM_KEYDOWN As Integer = &H100
        Const WM_KEYUP As Integer = &H101 '按键抬起消息
        Try
            PostMessage(Me.WebBrowser1.Handle, WM_KEYDOWN, CInt(key), 0)
        Catch ex As Exception

        End Try
        Threading.Thread.Sleep(10)


        Try
            PostMessage(Me.WebBrowser1.Handle, WM_KEYUP, CInt(key), 0)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Fires on every tick while TimerLogin is enabled. Login is judged only from the page: it
    ''' counts when a span bound to account.NickName holds at least one character of text.
    ''' </summary>
    Private Sub TimerLogin_Tick(sender As Object, e As EventArgs) Handles TimerLogin.Tick
        Try
            Dim islogin As Boolean = False
            ' Appending "" turns a Nothing attribute or text into an empty string, so the
            ' comparisons below cannot throw on missing values.
            Dim Link As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("span")
            Application.DoEvents()
            For Each link2 As HtmlElement In Link
                Application.DoEvents()
                If (link2.GetAttribute("ng-bind-html") & "") = "account.NickName" Then
                    If (link2.InnerText & "").Length >= 1 Then
                        islogin = True
                    End If
                End If
            Next
            ' Until the nickname shows up, the tick returns and the timer simply fires again.
            If islogin = False Then
                Exit Sub
            End If

            ' The timer is disabled first so that a later tick cannot show frmMain a second time.
            ' The 15-second sleep blocks the UI thread before frmMain appears.
            TimerLogin.Enabled = False
            Me.Hide()
            Application.DoEvents()
            Threading.Thread.Sleep(15000)
            frmMain.Show()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the friend list by clicking the contacts tab and pressing Down repeatedly. After each
    ''' press it reads the div whose class is "ng-isolate-scope active", which is the highlighted
    ''' contact. Each newly highlighted name becomes a ListFriend item. Its Name key is the avatar
    ''' src and its text is the trimmed name, and SetRemark later uses that src to find the contact.
    ''' </summary>
    Public Sub BindFriends()
        frmMain.ListFriend.Items.Clear()
        Dim links As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("a")
        Dim link As HtmlElement = (From I As HtmlElement In links Where I.GetAttribute("title") = "通讯录" Select I).FirstOrDefault
        link.InvokeMember("click")
        Dim Link2 As HtmlElement
        Application.DoEvents()
        Dim links2 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
        Link2 = (From I As HtmlElement In links2 Where I.GetAttribute("mm-repeat") = "item in allContacts" Select I).FirstOrDefault

        Dim JJj As HtmlElement
        Dim sameCount As Integer = 0
        Dim lastname As String = ""
        ' The loop ends after 10 consecutive presses that leave the same name highlighted, or
        ' after 10001 passes. For example, once the last contact is reached, presses 1–10 each
        ' raise sameCount, and on the next pass sameCount is 10 and the loop exits.
        For lll As Integer = 0 To 10000
            Application.DoEvents()
            If sameCount >= 10 Then
                Exit For
            End If
            PressKey(Keys.Down)
            Application.DoEvents()
            Threading.Thread.Sleep(40)
            Application.DoEvents()
            Dim links3 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
            JJj = (From I As HtmlElement In links3 Where (I.GetAttribute("classname") = "ng-isolate-scope active") Select I).FirstOrDefault

            ' If no contact is highlighted, JJj is Nothing and reading InnerText throws. The pass
            ' is then skipped and sameCount stays unchanged.
            Try
                If JJj.InnerText = lastname Then
                    sameCount = sameCount + 1
                    Continue For
                End If
                lastname = JJj.InnerText
                sameCount = 0
            Catch ex As Exception
                Continue For
            End Try

            Dim Ch As New ListViewItem
            Ch.ImageIndex = 0
            Ch.Name = JJj.GetElementsByTagName("img")(0).GetAttribute("src")
            Ch.Text = (JJj.InnerText & "").Trim
            Ch.Group = frmMain.ListFriend.Groups("ListViewGroupFriend")
            frmMain.ListFriend.Items.Add(Ch)

        Next

    End Sub
    ''' <summary>
    ''' Opens the account menu through the avatar link, then clicks the anchor with the sign-out
    ''' title. If either element is missing, the exception is swallowed and the attempt simply ends.
    ''' </summary>
    Public Sub Logout()
        Try
            Dim Link As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("a")
            Dim LL As HtmlElement = (From I As HtmlElement In Link Where (I.GetAttribute("ng-show") = "account.HeadImgUrl") Select I).FirstOrDefault
            LL.InvokeMember("click")
            Application.DoEvents()
            Threading.Thread.Sleep(100)
            Application.DoEvents()
            Dim L2 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("a")
            Dim LL2 As HtmlElement = (From I As HtmlElement In L2 Where (I.GetAttribute("title") = "退出") Select I).FirstOrDefault
            LL2.InvokeMember("click")
            Application.DoEvents()

            Threading.Thread.Sleep(100)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Searches for the friend by name, presses Enter to open the matching chat, types into
    ''' editArea and presses Return twice. It then checks the icon of the last "plain" message div
    ''' and returns False when that icon carries the failure class or when any step throws.
    ''' </summary>
    Public Function SendWxMessage(friendName As String, message As String) As Boolean

        ' "#RAND#" separates alternative texts, and one is picked uniformly. For example,
        ' "Hi#RAND#Hello" gives {"Hi","Hello"}, and Next(0, 2) picks index 0 or 1. Without the
        ' marker, the array has one element and the message is unchanged.
        Dim messg() As String = message.Replace("#RAND#", "※").Split("※"c)
        Dim rand As New Random
        message = messg(rand.Next(0, messg.Count))

        Try


            Dim Link3 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("input")
            For Each link33 As HtmlElement In Link3
                Application.DoEvents()

                If link33.GetAttribute("ng-model") = "keyword" Then
                    link33.Focus()
                    link33.InnerText = friendName
                    Exit For
                End If
            Next

            Application.DoEvents()
            Threading.Thread.Sleep(1000)
            Application.DoEvents()

            PressKey(Keys.Enter)
            Application.DoEvents()
            Threading.Thread.Sleep(100)
            Application.DoEvents()

            ' When frmMain.iszc is False, a fixed trailer is appended after a literal backslash-n.
            If frmMain.iszc = False Then
                Dim stss As String = "好友检测工具"
                message = message & "\n--来自[" & stss & "]测试谁把我拉黑删除了？快来试试 http://www.friendcheck.example"
            End If

            WebBrowser1.Document.GetElementById("editArea").InnerText = message.Replace(vbCrLf, "\n")
            WebBrowser1.Document.GetElementById("editArea").Focus()
            Application.DoEvents()
            ' Random.Next excludes its upper bound, so this pause lasts 10–599 ms.
            Threading.Thread.Sleep(New Random().Next(10, 600))
            Application.DoEvents()
            PressKey(Keys.Return)


            ' Focus is reapplied before the second Return, so the key reaches the edit area again.
            WebBrowser1.Document.GetElementById("editArea").Focus()

            Application.DoEvents()

            Threading.Thread.Sleep(100)


            Application.DoEvents()

            PressKey(Keys.Return)

            Application.DoEvents()
            Threading.Thread.Sleep(100)
            Application.DoEvents()


            Dim links2 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
            Dim simgs As New List(Of HtmlElement)
            For Each ii As HtmlElement In links2
                If ii.GetAttribute("classname") = "plain" Then
                    simgs.Add(ii)
                End If
            Next
            ' Only the newest plain message is checked. If there are none, indexing throws and the
            ' Catch returns False.
            Dim s5 As String = simgs(simgs.Count - 1).GetElementsByTagName("i")(0).GetAttribute("classname")
            If s5 = "ico_fail web_wechat_message_fail" Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Finds the chat-list entry whose h3 name equals friendName, with both sides trimmed. It
    ''' returns the deleted marker if the preview contains the friend-verification prompt and the
    ''' blocked marker if it contains the rejection text. The first matching entry decides the
    ''' result, and no match gives "". There is no Try here, so a missing chat list throws to the
    ''' caller.
    ''' </summary>
    Public Function GetCorpseState(ByVal friendName As String) As String
        Dim links3 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
        Dim chatList As HtmlElement = (From i As HtmlElement In links3 Where i.GetAttribute("mm-repeat") = "chatContact in chatList track by chatContact.UserName" Select i).FirstOrDefault
        Dim chatDivs As HtmlElementCollection = chatList.GetElementsByTagName("div")
        Dim liststrs As List(Of HtmlElement) = (From i As HtmlElement In chatDivs Where i.GetAttribute("classname") = "info" Select i).ToList()
        For Each ii As HtmlElement In liststrs
            If (ii.GetElementsByTagName("h3")(0).InnerText & "").Trim = friendName.Trim Then
                Dim message As String = ii.GetElementsByTagName("p")(0).InnerText & ""
                If message.Contains("请先发送好友验证请求") Then
                    Return "被删除"
                ElseIf message.Contains("但被对方拒收了") Then
                    Return "被拉黑"
                Else
                    Return ""
                End If
            End If
        Next
        Return ""

    End Function
    ''' <summary>
    ''' Filters contacts by name, then clicks the img whose src equals avatarSrc, which is the Name
    ''' key stored by BindFriends. Next it opens the chat title, then the profile, and writes the
    ''' remark, pressing Enter to commit. It returns False when no img matches avatarSrc, and True
    ''' only when every step finishes without an exception.
    ''' </summary>
    Public Function SetRemark(ByVal friendName As String, ByVal avatarSrc As String) As Boolean

        Try
            Dim links3 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("input")
            For Each link33 As HtmlElement In links3
                Application.DoEvents()

                If link33.GetAttribute("ng-model") = "keyword" Then
                    link33.Focus()
                    link33.InnerText = friendName
                    Exit For
                End If
            Next
            Application.DoEvents()
            Threading.Thread.Sleep(500)
            Application.DoEvents()
            Dim liststrs As HtmlElement = (From i As HtmlElement In WebBrowser1.Document.GetElementsByTagName("div") Where i.GetAttribute("classname") = "contacts scrollbar-dynamic scroll-content" Select i).FirstOrDefault()
            Dim clicked As Boolean = False
            For Each ii As HtmlElement In liststrs.GetElementsByTagName("img")
                If ii.GetAttribute("src") = avatarSrc Then
                    ii.InvokeMember("click")
                    clicked = True
                    Exit For
                End If
            Next
            If clicked = False Then
                Return False
            End If
            Application.DoEvents()
            Threading.Thread.Sleep(500)
            Application.DoEvents()
            Dim links4 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
            Dim link4 As HtmlElement = (From i As HtmlElement In links4 Where i.GetAttribute("classname") = "title poi" Select i).FirstOrDefault
            link4.InvokeMember("click")
            Application.DoEvents()
            Threading.Thread.Sleep(500)
            Application.DoEvents()
            Dim links5 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("img")
            Dim link5 As HtmlElement = ( _
From I As HtmlElement In links5 _
                    Where I.GetAttribute("ng-click") = "showProfile($event,currentContact.UserName)" _
                                    Select I).FirstOrDefault()
            link5.InvokeMember("click")
            Application.DoEvents()
            ' Waits a random 500–4999 ms for the profile panel to appear.
            Threading.Thread.Sleep(New Random().Next(500, 5000))
            Application.DoEvents()
            Dim links6 As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("p")
            Dim link6 As HtmlElement = ( _
                From I As HtmlElement In links6 _
                                Where I.GetAttribute("classname") = "value J_Text ng-binding" Select I).FirstOrDefault()
            link6.Focus()
            ' Existing "AAAAA" text is stripped before the prefix is added, so marking twice gives
            ' the same result: "AAAAABob" stays "AAAAABob".
            link6.InnerText = "AAAAA" & friendName.Replace("AAAAA", "").Trim
            PressKey(Keys.Enter)

            Return True


        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets an img element's rendered bitmap through the clipboard. It places the element in a
    ''' control range, runs Copy, and reads Clipboard.GetImage. This replaces whatever was on the
    ''' clipboard.
    ''' </summary>
    Private Function GetWebImage(WebCtl As WebBrowser, ImgeTag As HtmlElement) As Image
        Dim mHtmlDoc As HTMLDocument
        Dim mHtmlBody As HTMLBody
        Dim mImageRange As IHTMLControlRange
        Dim mImageElement As IHTMLControlElement

        mHtmlDoc = WebCtl.Document.DomDocument
        mHtmlBody = mHtmlDoc.body()
        mImageRange = mHtmlBody.createControlRange()
        mImageElement = ImgeTag.DomElement
        mImageRange.add(mImageElement)
        mImageRange.execCommand("Copy", False, Nothing)
        Dim objimage As Image = Clipboard.GetImage
        Try


        Catch ex As Exception

        End Try
        Return objimage
    End Function

End Class
