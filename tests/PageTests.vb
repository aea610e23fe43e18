Imports System.IO
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Drives frmLogin and frmMain through the page stand-in (stubs/MonoWebKit): each test writes its
' own page, points CHAT_PAGE at it and makes new default instances of the forms; the login window
' loads the page.
Public Class PageTests

    ''' <summary>
    ''' Only the second entry carries the active class; the test below expects BindFriends to list
    ''' just that one, with its text trimmed to Bea and its image source as the item name.
    ''' </summary>
    Private Const Contacts As String = "<a title='通讯录'>通讯录</a><div mm-repeat='item in allContacts'>" &
        "<div class='ng-isolate-scope'><img src='al.png'/>Al</div><div class='ng-isolate-scope active'><img src='bea.png'/> Bea </div></div>"
    ''' <summary>
    ''' Bo has two entries with different notices, and the test expects the blocked state for Bo, so
    ''' the earlier entry decides.
    ''' </summary>
    Private Const ChatList As String = "<input ng-model='keyword'/><div mm-repeat='chatContact in chatList track by chatContact.UserName'>" &
        "<div class='info'><h3> Dee </h3><p>请先发送好友验证请求</p></div>" &
        "<div class='info'><h3>Bo</h3><p>消息已发出，但被对方拒收了。</p></div>" &
        "<div class='info'><h3>Bo</h3><p>请先发送好友验证请求</p></div>" &
        "<div class='info'><h3>Cy</h3><p>你好</p></div></div>"

    ''' <summary>
    ''' Each call writes its own temporary page. Both variables are set before the default instances
    ''' are cleared, so the next access to frmLogin builds a new form that sees this engine and this
    ''' page rather than an earlier test's.
    ''' </summary>
    Private Shared Function Login(body As String) As quadalor.frmLogin
        Dim page As String = Path.GetTempFileName()
        File.WriteAllText(page, "<html><body>" & body & "</body></html>")
        Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", "webkit")
        Environment.SetEnvironmentVariable("CHAT_PAGE", page)
        quadalor.My.MyProject.Forms.frmLogin = Nothing
        quadalor.My.MyProject.Forms.frmMain = Nothing
        Return quadalor.My.MyProject.Forms.frmLogin
    End Function

    ''' <summary>
    ''' Runs the message loop so the browser's events and the forms' handlers can fire. It stops
    ''' when the time is up or once until returns True, and it returns quietly on timeout, so the
    ''' asserts after it decide the outcome. For example, Pump(2) with no condition runs about 100
    ''' rounds of 20 ms.
    ''' </summary>
    Private Shared Sub Pump(seconds As Integer, Optional until As Func(Of Boolean) = Nothing)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do While clock.Elapsed.TotalSeconds < seconds AndAlso (until Is Nothing OrElse Not until())
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub SigningInHidesTheLoginWindowAndShowsTheMainWindow()
        Dim form As quadalor.frmLogin = Login("<span ng-bind-html='account.NickName'>Lin</span>")
        form.Show()
        ' Waits up to 30 seconds, ending early as soon as the main window shows.
        Pump(30, Function() quadalor.My.MyProject.Forms.frmMain.Visible)
        Assert.False(form.Visible)
        Assert.True(quadalor.My.MyProject.Forms.frmMain.Visible)
    End Sub

    <Fact>
    Public Sub AnEmptyNicknameIsNoSignIn()
        Dim form As quadalor.frmLogin = Login("<span ng-bind-html='account.NickName'></span>")
        form.Show()
        ' Nothing is expected to change here, so a fixed two seconds is waited out before
        ' checking.
        Pump(2)
        Assert.True(form.Visible)
        Assert.False(quadalor.My.MyProject.Forms.frmMain.Visible)
    End Sub

    <Fact>
    Public Sub BindFriendsListsTheHighlightedContact()
        Dim form As quadalor.frmLogin = Login(Contacts)
        Dim list As ListView = quadalor.My.MyProject.Forms.frmMain.ListFriend
        ' This leftover item shows that BindFriends clears the list before filling it.
        list.Items.Add("stale")
        form.BindFriends()
        Assert.Equal(1, list.Items.Count)
        Assert.Equal("bea.png", list.Items(0).Name)
        Assert.Equal("Bea", list.Items(0).Text)
        Assert.Equal("ListViewGroupFriend", list.Items(0).Group.Name)
    End Sub

    <Fact>
    Public Sub GetCorpseStateReadsTheChatList()
        Dim form As quadalor.frmLogin = Login(ChatList)
        Assert.Equal("被删除", form.GetCorpseState("Dee "))
        Assert.Equal("被拉黑", form.GetCorpseState("Bo"))
        ' Cy's entry holds an ordinary message and Zed has no entry at all; both give an empty
        ' string.
        Assert.Equal("", form.GetCorpseState("Cy"))
        Assert.Equal("", form.GetCorpseState("Zed"))
        ' On a page without the chat list, GetCorpseState throws rather than returning a state.
        Assert.ThrowsAny(Of Exception)(Sub() Login(Contacts).GetCorpseState("Bea"))
    End Sub

    <Fact>
    Public Sub CheckMovesDeletedAndBlockedFriends()
        Login(ChatList)
        Dim main As quadalor.frmMain = quadalor.My.MyProject.Forms.frmMain
        ' Items are added in this order, so indexes 0, 1 and 2 below stand for Dee, Bo and Cy.
        For Each name As String In {"Dee", "Bo", "Cy"}
            main.ListFriend.Items.Add(New ListViewItem(name, main.ListFriend.Groups("ListViewGroupFriend")))
        Next
        ' The form is shown first because PerformClick raises Click only when the button can be
        ' selected, which a button on a hidden form cannot.
        main.Show()
        main.btnCheck.PerformClick()
        Assert.Equal("ListViewGroupDelete", main.ListFriend.Items(0).Group.Name)
        Assert.Equal("ListViewGroupBlack", main.ListFriend.Items(1).Group.Name)
        Assert.Equal("ListViewGroupFriend", main.ListFriend.Items(2).Group.Name)
    End Sub
End Class
