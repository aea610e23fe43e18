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
            Dim spans As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("span")
            Application.DoEvents()
            For Each span As HtmlElement In spans
                Application.DoEvents()
                If (span.GetAttribute("ng-bind-html") & "") = "account.NickName" Then
                    If (span.InnerText & "").Length >= 1 Then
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
        Dim anchors As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("a")
        Dim contactsTab As HtmlElement = (From I As HtmlElement In anchors Where I.GetAttribute("title") = "通讯录" Select I).FirstOrDefault
        contactsTab.InvokeMember("click")
        Dim contactList As HtmlElement
        Application.DoEvents()
        Dim divs As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
        contactList = (From I As HtmlElement In divs Where I.GetAttribute("mm-repeat") = "item in allContacts" Select I).FirstOrDefault

        Dim highlighted As HtmlElement
        Dim sameCount As Integer = 0
        Dim lastname As String = ""
        ' The loop ends after 10 consecutive presses that leave the same name highlighted, or
        ' after 10001 passes. For example, once the last contact is reached, presses 1–10 each
        ' raise sameCount, and on the next pass sameCount is 10 and the loop exits.
        For pass As Integer = 0 To 10000
            Application.DoEvents()
            If sameCount >= 10 Then
                Exit For
            End If
            PressKey(Keys.Down)
            Application.DoEvents()
            Threading.Thread.Sleep(40)
            Application.DoEvents()
            Dim pageDivs As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
            highlighted = (From I As HtmlElement In pageDivs Where (I.GetAttribute("classname") = "ng-isolate-scope active") Select I).FirstOrDefault

            ' If no contact is highlighted, highlighted is Nothing and reading InnerText throws. The
            ' pass is then skipped and sameCount stays unchanged.
            Try
                If highlighted.InnerText = lastname Then
                    sameCount = sameCount + 1
                    Continue For
                End If
                lastname = highlighted.InnerText
                sameCount = 0
            Catch ex As Exception
                Continue For
            End Try

            Dim item As New ListViewItem
            item.ImageIndex = 0
            item.Name = highlighted.GetElementsByTagName("img")(0).GetAttribute("src")
            item.Text = (highlighted.InnerText & "").Trim
            item.Group = frmMain.ListFriend.Groups("ListViewGroupFriend")
            frmMain.ListFriend.Items.Add(item)

        Next

    End Sub
    ''' <summary>
    ''' Opens the account menu through the avatar link, then clicks the anchor with the sign-out
    ''' title. If either element is missing, the exception is swallowed and the attempt simply ends.
    ''' </summary>
    Public Sub Logout()
        Try
            Dim anchors As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("a")
            Dim avatarLink As HtmlElement = (From I As HtmlElement In anchors Where (I.GetAttribute("ng-show") = "account.HeadImgUrl") Select I).FirstOrDefault
            avatarLink.InvokeMember("click")
            Application.DoEvents()
            Threading.Thread.Sleep(100)
            Application.DoEvents()
            Dim menuAnchors As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("a")
            Dim logoutLink As HtmlElement = (From I As HtmlElement In menuAnchors Where (I.GetAttribute("title") = "退出") Select I).FirstOrDefault
            logoutLink.InvokeMember("click")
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
        Dim texts() As String = message.Replace("#RAND#", "※").Split("※"c)
        Dim rand As New Random
        message = texts(rand.Next(0, texts.Count))

        Try


            Dim inputs As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("input")
            For Each field As HtmlElement In inputs
                Application.DoEvents()

                If field.GetAttribute("ng-model") = "keyword" Then
                    field.Focus()
                    field.InnerText = friendName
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


            Dim divs As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
            Dim plainDivs As New List(Of HtmlElement)
            For Each div As HtmlElement In divs
                If div.GetAttribute("classname") = "plain" Then
                    plainDivs.Add(div)
                End If
            Next
            ' Only the newest plain message is checked. If there are none, indexing throws and the
            ' Catch returns False.
            Dim iconClass As String = plainDivs(plainDivs.Count - 1).GetElementsByTagName("i")(0).GetAttribute("classname")
            If iconClass = "ico_fail web_wechat_message_fail" Then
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
        Dim divs As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
        Dim chatList As HtmlElement = (From i As HtmlElement In divs Where i.GetAttribute("mm-repeat") = "chatContact in chatList track by chatContact.UserName" Select i).FirstOrDefault
        Dim chatDivs As HtmlElementCollection = chatList.GetElementsByTagName("div")
        Dim entries As List(Of HtmlElement) = (From i As HtmlElement In chatDivs Where i.GetAttribute("classname") = "info" Select i).ToList()
        For Each entry As HtmlElement In entries
            If (entry.GetElementsByTagName("h3")(0).InnerText & "").Trim = friendName.Trim Then
                Dim preview As String = entry.GetElementsByTagName("p")(0).InnerText & ""
                If preview.Contains("请先发送好友验证请求") Then
                    Return "被删除"
                ElseIf preview.Contains("但被对方拒收了") Then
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
            Dim inputs As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("input")
            For Each field As HtmlElement In inputs
                Application.DoEvents()

                If field.GetAttribute("ng-model") = "keyword" Then
                    field.Focus()
                    field.InnerText = friendName
                    Exit For
                End If
            Next
            Application.DoEvents()
            Threading.Thread.Sleep(500)
            Application.DoEvents()
            Dim contacts As HtmlElement = (From i As HtmlElement In WebBrowser1.Document.GetElementsByTagName("div") Where i.GetAttribute("classname") = "contacts scrollbar-dynamic scroll-content" Select i).FirstOrDefault()
            Dim clicked As Boolean = False
            For Each avatar As HtmlElement In contacts.GetElementsByTagName("img")
                If avatar.GetAttribute("src") = avatarSrc Then
                    avatar.InvokeMember("click")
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
            Dim divs As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("div")
            Dim chatTitle As HtmlElement = (From i As HtmlElement In divs Where i.GetAttribute("classname") = "title poi" Select i).FirstOrDefault
            chatTitle.InvokeMember("click")
            Application.DoEvents()
            Threading.Thread.Sleep(500)
            Application.DoEvents()
            Dim imgs As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("img")
            Dim profileAvatar As HtmlElement = ( _
From I As HtmlElement In imgs _
                    Where I.GetAttribute("ng-click") = "showProfile($event,currentContact.UserName)" _
                                    Select I).FirstOrDefault()
            profileAvatar.InvokeMember("click")
            Application.DoEvents()
            ' Waits a random 500–4999 ms for the profile panel to appear.
            Threading.Thread.Sleep(New Random().Next(500, 5000))
            Application.DoEvents()
            Dim paragraphs As HtmlElementCollection = WebBrowser1.Document.GetElementsByTagName("p")
            Dim remark As HtmlElement = ( _
                From I As HtmlElement In paragraphs _
                                Where I.GetAttribute("classname") = "value J_Text ng-binding" Select I).FirstOrDefault()
            remark.Focus()
            ' Existing "AAAAA" text is stripped before the prefix is added, so marking twice gives
            ' the same result: "AAAAABob" stays "AAAAABob".
            remark.InnerText = "AAAAA" & friendName.Replace("AAAAA", "").Trim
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
    Private Function GetWebImage(WebCtl As WebBrowser, imageTag As HtmlElement) As Image
        Dim mHtmlDoc As HTMLDocument
        Dim mHtmlBody As HTMLBody
        Dim mImageRange As IHTMLControlRange
        Dim mImageElement As IHTMLControlElement

        mHtmlDoc = WebCtl.Document.DomDocument
        mHtmlBody = mHtmlDoc.body()
        mImageRange = mHtmlBody.createControlRange()
        mImageElement = imageTag.DomElement
        mImageRange.add(mImageElement)
        mImageRange.execCommand("Copy", False, Nothing)
        Dim copied As Image = Clipboard.GetImage
        Return copied
    End Function

End Class
