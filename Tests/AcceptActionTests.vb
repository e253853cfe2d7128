''' <summary>The Accept page's data (accept.sql) with the settings, reasons, a third place and the voters of acceptaction.sql.</summary>
Public Class AcceptActionHost
    Inherits AppHost

    Public Sub New()
        MyBase.New({"accept.sql", "acceptaction.sql"})
    End Sub
End Class

''' <summary>
''' Accept.aspx's actions over HTTP as a browser posts them. A confirmation works as the page's dialog does
''' on OK: the first post only asks; the test then sets the cookie the dialog's callback sets and posts the button again.
''' </summary>
Public Class AcceptActionTests
    Implements IClassFixture(Of AcceptActionHost)

    Private ReadOnly mHost As AcceptActionHost

    Public Sub New(ByVal host As AcceptActionHost)
        mHost = host
    End Sub

    ''' <summary>Logs in and, unless roll is empty, finds the voter of that roll number ("投票区-簿冊-頁-行").</summary>
    Private Function Open(ByVal roll As String, Optional ByVal user As String = "user1") As WebSession
        Dim web As WebSession = mHost.LogIn(user, "pw" & user.Substring(4))
        If roll.Length > 0 Then Search(web, roll)
        Return web
    End Function

    Private Shared Function Search(ByVal web As WebSession, ByVal roll As String) As String
        Dim parts As String() = roll.Split("-"c)
        Return web.Post("btnSearch", New Dictionary(Of String, String) From {{"txtPollsCode", parts(0)}, {"txtBookNum", parts(1)}, {"txtPageNum", parts(2)}, {"txtLineNum", parts(3)}, {"txtNameKana", ""}, {"txtBirthday", ""}})
    End Function

    ''' <summary>The check boxes of the given grdElectionList rows (0: 市長選挙, 1: 市議会議員選挙), ticked.</summary>
    Private Shared Function Tick(ByVal ParamArray rows As Integer()) As Dictionary(Of String, String)
        Return rows.ToDictionary(Function(r) "grdElectionList$ctl" & (r + 2).ToString("00") & "$chkChoice", Function(r) "on")
    End Function

    ''' <summary>Posts a button with elections ticked, confirms it through its cookie and posts it again.</summary>
    Private Shared Function Confirm(ByVal web As WebSession, ByVal button As String, ByVal cookie As String, ByVal ParamArray rows As Integer()) As String
        web.Post(button, Tick(rows))
        web.SetCookie(cookie, "true")
        Return web.Post(button, Tick(rows))
    End Function

    Private Function Votes(ByVal person As Integer) As DataRow()
        Return mHost.Query("SELECT * FROM [投票情報] WHERE [個人番号]=" & person & " ORDER BY [選挙ID],[処理ID]").Rows.Cast(Of DataRow)().ToArray()
    End Function

    Private Shared Function Label(ByVal html As String, ByVal id As String) As String
        Return Text.RegularExpressions.Regex.Match(html, "id=""" & id & """[^>]*>([^<]*)<").Groups(1).Value
    End Function

    ''' <summary>A grid's body rows as the texts of their cells.</summary>
    Private Shared Function Grid(ByVal html As String, ByVal id As String) As String()()
        Dim table As String = Text.RegularExpressions.Regex.Match(html, "<table[^>]*id=""" & id & """.*?</table>", Text.RegularExpressions.RegexOptions.Singleline).Value
        Return Text.RegularExpressions.Regex.Matches(table, "<tr[^>]*>(.*?)</tr>", Text.RegularExpressions.RegexOptions.Singleline).Cast(Of Text.RegularExpressions.Match)() _
            .Select(Function(row) Text.RegularExpressions.Regex.Matches(row.Groups(1).Value, "<td[^>]*>(.*?)</td>", Text.RegularExpressions.RegexOptions.Singleline).Cast(Of Text.RegularExpressions.Match)() _
                .Select(Function(c) Net.WebUtility.HtmlDecode(Text.RegularExpressions.Regex.Replace(c.Groups(1).Value, "<[^>]*>", "")).Trim()).ToArray()) _
            .Where(Function(cells) cells.Length > 0).ToArray()
    End Function

    ''' <summary>grdElectionList's 受付可否 (1) and 男 (5) cells of 市長選挙.</summary>
    Private Shared Function Mayor(ByVal html As String) As String()
        Dim row As String() = Grid(html, "grdElectionList").First(Function(r) r(2) = "市長選挙")
        Return {row(1), row(5)}
    End Function

    <Fact>
    Public Sub AcceptAfterConfirmationWritesVotedRowsShowsVoterInJournalAndCountsGoUp()
        Using web As WebSession = Open("1-1-2-1")   ' 1003 鈴木一郎, male
            Dim males As Integer = CInt(Mayor(web.Html)(1))
            Assert.Contains("受付を行いますか？", web.Post("btnAccept", Tick(0, 1)))
            Assert.Empty(Votes(1003))
            web.SetCookie("AcceptInfo", "true")
            Dim html As String = web.Post("btnAccept", Tick(0, 1))
            Assert.Contains("投票を受付しました。", html)
            Assert.Equal("false", web.Cookie("AcceptInfo"))
            Dim rows As DataRow() = Votes(1003)
            Assert.Equal({1, 2}, rows.Select(Function(r) CInt(r("選挙ID"))))
            For Each row As DataRow In rows
                Assert.Equal({"7", "001", "02"}, {row("投票状態"), row("投票場所"), row("受付区分")})
                Assert.False(IsDBNull(row("投票処理日時")))
                Assert.NotEqual(String.Empty, row("投票処理端末").ToString())
            Next
            Assert.Equal({"鈴木　一郎", "受付"}, {Label(html, "lblBasisName0"), Label(html, "lblBasisState0")})
            Assert.Equal({"投票済", (males + 1).ToString()}, Mayor(html))

            ' Accepting the same voter again: the search says so, and an accept writes nothing.
            Assert.Contains("既に以下の受付が済んでいます。", Search(web, "1-1-2-1"))
            web.SetCookie("AcceptInfo", "true")
            Assert.Contains("受付を行うことができない選挙が選択されています。", web.Post("btnAccept", Tick(0, 1)))
            Assert.Equal(2, Votes(1003).Length)
        End Using
    End Sub

    <Fact>
    Public Sub RefuseWritesTheReasonChosenInThePromptWithState5()
        Using web As WebSession = Open("1-1-4-1")   ' 2001
            Dim html As String = web.Post("btn5", Tick(0))
            Assert.Contains("jPromptReject(", html)
            Assert.Contains("投票所内の秩序違反", html)
            Assert.Empty(Votes(2001))
            web.SetCookie("RejectInfo", "true")
            web.SetCookie("RejectValue", "2")
            html = web.Post("btn5", Tick(0))
            Dim row As DataRow = Votes(2001).Single()
            Assert.Equal({"1", "5", "2"}, {row("選挙ID").ToString(), row("投票状態"), row("拒否理由")})
            Assert.Equal("拒否", Label(html, "lblBasisState0"))
            Assert.Equal("false", web.Cookie("RejectInfo"))
        End Using
    End Sub

    <Fact>
    Public Sub CancelAfterConfirmationSetsCancelTimeAndCountsGoDown()
        Using web As WebSession = Open("1-1-4-2")   ' 2002, male, has voted for 市長選挙
            Dim males As Integer = CInt(Mayor(web.Html)(1))
            Assert.Contains("指定された選挙の投票を取消します。", web.Post("btn9", Tick(0)))
            Assert.True(IsDBNull(Votes(2002).Single()("取消日時")))
            web.SetCookie("CancelInfo", "true")
            Dim html As String = web.Post("btn9", Tick(0))
            Assert.Contains("投票状態を取消しました。", html)
            Assert.False(IsDBNull(Votes(2002).Single()("取消日時")))
            Assert.Equal({"可", (males - 1).ToString()}, Mayor(html))
            Assert.Equal("取消", Label(html, "lblBasisState0"))
            Assert.Equal("false", web.Cookie("CancelInfo"))
        End Using
    End Sub

    <Fact>
    Public Sub ProxyWritesTheReasonAndHelpersChosenInThePrompt()
        Using web As WebSession = Open("1-1-4-3")   ' 2003, voted for 市長選挙 by proxy (投票方法 3) with one helper
            Dim html As String = web.Post("btn8", Tick(0))
            Assert.Single(Text.RegularExpressions.Regex.Matches(html, "jPromptDeputy\(").Cast(Of Object)())
            Assert.Contains("身体の故障", html)
            Assert.Contains("""DeputyName"":[{""NameDeputy1"":""補助花子"",""NameDeputy2"":""""}]", html)   ' the helper of the earlier proxy vote, paired with no second one
            Assert.DoesNotContain(".focus(,", html)
            web.SetCookie("DeputyInfo", "true")
            web.SetCookie("DeputyValue", Uri.EscapeDataString("{""DeputyReason"":""1"",""Deputy1"":""補助　一郎"",""Deputy2"":""補助　二郎""}"))
            html = web.Post("btn8", Tick(0))
            Assert.Contains("代理投票の情報を登録しました。", html)
            Dim row As DataRow = Votes(2003).Single()
            Assert.Equal({"1", "補助　一郎", "補助　二郎"}, {row("代理事由"), row("代理補助者氏名１"), row("代理補助者氏名２")})
        End Using
        Using web As WebSession = Open("1-1-1-1")   ' 1001 has not voted: nothing to register, said once
            Dim html As String = web.Post("btn8", Tick(0))
            Assert.Single(Text.RegularExpressions.Regex.Matches(html, "代理投票済みの選挙がありません。").Cast(Of Object)())
        End Using
    End Sub

    <Fact>
    Public Sub VoteCountsShowAcceptedVotesOfTheUsersPlacePerElection()
        ' user3 works at place 003: one vote of each sex for 市長選挙; a refusal and a cancelled vote do not count.
        Using web As WebSession = Open("", "user3")
            Assert.Contains("投票数を更新しますか？", web.Post("btn6"))
            web.SetCookie("ConfirmVoteNum", "true")
            Dim html As String = web.Post("btn6")
            Assert.Equal({"市長選挙|1|1|2", "市議会議員選挙|0|0|0"}, Grid(html, "grdVoteList").Select(Function(r) String.Join("|", r)))
            Assert.Equal("false", web.Cookie("ConfirmVoteNum"))
        End Using
    End Sub

    <Fact>
    Public Sub HouseholdListsTheMembersAndOneCanBeTaken()
        Using web As WebSession = Open("1-1-1-1")   ' 1001, household 5001 with 1002
            Dim html As String = web.Post("btnFamily")
            Assert.EndsWith("/App/AcceptSelectList.aspx", web.Url.AbsolutePath)
            Assert.Equal({"山田　太郎", "山田　花子"}, Grid(html, "grdVoter").Select(Function(r) r(4)))
            web.SetCookie("AcceptList", "1")
            html = web.Post("btnSelect")
            Assert.EndsWith("/App/Accept.aspx", web.Url.AbsolutePath)
            Assert.Equal("山田　花子", Label(html, "lblNameKanji"))
            Assert.Equal(String.Empty, web.Cookie("AcceptList"))
        End Using
    End Sub

    <Fact>
    Public Sub ClearButtonsAskFirstThenClearTheVoter()
        ' (btn2 and btn4 focus their field through Page.SetFocus, which ASP.NET renders for browsers only.)
        For Each clear As String() In {({"btn2", "ConfirmClear", "全てクリア", ""}),
                                       ({"btn3", "ConfirmClear", "カナ氏名クリア", "$('#txtNameKana').focus()"}),
                                       ({"btn4", "ConfirmClearNum", "番号クリア", ""})}
            Using web As WebSession = Open("1-1-1-1")
                Dim html As String = web.Post(clear(0))
                Assert.Contains(clear(2) & "を実行しますか？", html)
                Assert.Equal("山田　太郎", Label(html, "lblNameKanji"))
                web.SetCookie(clear(1), "true")
                html = web.Post(clear(0))
                Assert.Equal(String.Empty, Label(html, "lblNameKanji"))
                Assert.Empty(Grid(html, "grdElectionList"))
                Dim fields As Dictionary(Of String, String) = WebSession.FormFields(html)
                Assert.Equal({"", "", ""}, {fields("txtPollsCode"), fields("txtNameKana"), fields("txtBirthday")})
                Assert.Contains(clear(3), html)
                Assert.Equal("false", web.Cookie(clear(1)))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub MemoShowsTheAlertThenAcceptMemoWithAWayBack()
        Using web As WebSession = Open("1-1-3-1")   ' 1005 佐藤道子
            Assert.Single(Text.RegularExpressions.Regex.Matches(web.Html, "jAlert\('車椅子で来場されます'[^;]*\{SetLockScreen\('lockid'\);window\.location = 'AcceptMemo\.aspx';").Cast(Of Object)())
            Dim html As String = web.Get("AcceptMemo.aspx")
            Assert.Equal({"佐藤　道子", "車椅子で来場されます"}, {Label(html, "lblNameKanji"), Label(html, "lblMemo")})
            Assert.Contains("href=""Accept.aspx""", html)
            web.SetCookie("ShowMemo", "true")
            html = web.Get("Accept.aspx")
            Assert.Equal("佐藤　道子", Label(html, "lblNameKanji"))
            Assert.DoesNotContain("AcceptMemo.aspx", html)
            Assert.Equal("false", web.Cookie("ShowMemo"))
        End Using
    End Sub

    <Fact>
    Public Sub LeaveButtonsOpenVoteStateVoterListAndLogin()
        For Each leave As String() In {({"btn7", "VoteStateList.aspx"}), ({"btn10", "VoterList.aspx"}), ({"btn11", "Login.aspx"})}
            Using web As WebSession = Open("")
                ' 終了 closes the window in the browser, as Login's 終了 does, and posts nothing back.
                Assert.Contains("id=""btn12"" onclick=""window.open(&#39;about:blank&#39;, &#39;_self&#39;).close(); return false;""", web.Html)
                web.Post(leave(0))
                Assert.EndsWith("/App/" & leave(1), web.Url.AbsolutePath)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ElectionsOutOfAgeAreaOrPeriodAreNotAccepted()
        ' 2004 is 16 on the day: no election can be accepted.
        Using web As WebSession = Open("1-1-4-4")
            Assert.Contains("受付できる選挙がありません。", web.Html)
            Assert.Equal({"不可", "不可"}, Grid(web.Html, "grdElectionList").Select(Function(r) r(1)))
            web.SetCookie("AcceptInfo", "true")
            web.Post("btnAccept", Tick(0))
            Assert.Empty(Votes(2004))
        End Using
        ' 1004 belongs to another area: the accept button is off.
        Using web As WebSession = Open("2-2-1-1")
            Assert.Matches("id=""btnAccept""[^>]*disabled", web.Html)
        End Using
        ' The day period of an election starts on its 執行日: accepting on the day before is refused.
        Using web As WebSession = Open("1-1-1-1")
            web.SetCookie("AcceptInfo", "true")
            Dim changes As Dictionary(Of String, String) = Tick(0)
            changes("txtAcceptDay") = Date.Today.AddDays(-1).ToString("yyyy/MM/dd")
            Dim html As String = web.Post("btnAccept", changes)
            Assert.Contains("受付を行うことができない選挙が選択されています。", html)
            Assert.Equal("受付日外", Mayor(html)(0))
            Assert.Empty(Votes(1001))
        End Using
    End Sub

    <Fact>
    Public Sub CancelTouchesOnlyTheTickedLiveRowAndAcceptAfterwardsAddsANewRow()
        Using other As WebSession = Open("1-1-5-3"), web As WebSession = Open("1-1-5-3")   ' 2007 has voted in both
            Confirm(other, "btn9", "CancelInfo", 1)
            Dim rows As DataRow() = Votes(2007)
            Assert.True(IsDBNull(rows(0)("取消日時")))
            Dim cancelled As Object = rows(1)("取消日時")
            Assert.False(IsDBNull(cancelled))
            ' The second terminal still shows the vote: its cancel finds the row changed and writes nothing.
            Dim html As String = Confirm(web, "btn9", "CancelInfo", 1)
            Assert.Equal(Net.HttpStatusCode.OK, web.Status)
            Assert.DoesNotContain("投票状態を取消しました。", html)
            Assert.Equal(cancelled, Votes(2007)(1)("取消日時"))

            Search(web, "1-1-5-3")
            Confirm(web, "btnAccept", "AcceptInfo", 1)
            Assert.Equal({"1:0:True:7", "2:0:False:7", "2:1:True:7"},
                         Votes(2007).Select(Function(r) r("選挙ID").ToString() & ":" & r("処理ID").ToString() & ":" & IsDBNull(r("取消日時")).ToString() & ":" & r("投票状態").ToString()))
        End Using
    End Sub

End Class
