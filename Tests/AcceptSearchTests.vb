''' <summary>The application on Tests/Data/accept.sql: two elections held today and the voters the Accept page finds.</summary>
Public Class AcceptHost
    Inherits AppHost

    Public Sub New()
        ' accept.sql is read after app-data.sql, so its rows are added to the base data that every
        ' host loads.
        MyBase.New({"accept.sql"})
    End Sub
End Class

''' <summary>Accept.aspx's search jobs, over HTTP as a browser posts them: 検索 is a LinkButton postback with no key cookies.</summary>
Public Class AcceptSearchTests
    Implements IClassFixture(Of AcceptHost)

    ''' <summary>
    ''' xUnit builds one AcceptHost for the whole class and hands it to each test instance, so all
    ''' facts here run against the same application and database.
    ''' </summary>
    Private ReadOnly mHost As AcceptHost

    Public Sub New(ByVal host As AcceptHost)
        mHost = host
    End Sub

    ''' <summary>
    ''' user1/pw1 is one of the users that lead to Accept.aspx after login; each call makes a new
    ''' session, so no test sees another's page state.
    ''' </summary>
    Private Function OpenAccept() As WebSession
        Return mHost.LogIn("user1", "pw1")
    End Function

    ''' <summary>Clicks 検索 with the search fields cleared but the given ones (name, value, name, value...).</summary>
    Private Shared Function Search(ByVal web As WebSession, ByVal ParamArray fields As String()) As String
        ' Every search field is first set to empty, so numbers the page filled back after an
        ' earlier search are not posted again with the next one.
        Dim changes As New Dictionary(Of String, String)
        For Each name As String In {"txtPollsCode", "txtBookNum", "txtPageNum", "txtLineNum", "txtNameKana", "txtBirthday"}
            changes(name) = String.Empty
        Next
        ' The arguments come in name/value pairs; an odd count fails on fields(i + 1). A later
        ' pair for the same name overwrites an earlier one, e.g. Search(web, "txtNameKana",
        ' "ｽｽﾞｷ") posts five empty fields and that one kana value.
        For i As Integer = 0 To fields.Length - 1 Step 2
            changes(fields(i)) = fields(i + 1)
        Next
        Return web.Post("btnSearch", changes)
    End Function

    ''' <summary>
    ''' Only the four roll-number fields get values; kana and birthday stay empty.
    ''' </summary>
    Private Shared Function SearchNumber(ByVal web As WebSession, ByVal polls As String, ByVal book As String, ByVal page As String, ByVal line As String) As String
        Return Search(web, "txtPollsCode", polls, "txtBookNum", book, "txtPageNum", page, "txtLineNum", line)
    End Function

    ''' <summary>
    ''' Captures the text between the tag with this id and the next "&lt;". When no tag matches,
    ''' Groups(1).Value is an empty string, so a missing label and an empty one both read as "",
    ''' which the no-voter checks rely on.
    ''' </summary>
    Private Shared Function Label(ByVal html As String, ByVal id As String) As String
        Return Text.RegularExpressions.Regex.Match(html, "id=""" & id & """[^>]*>([^<]*)<").Groups(1).Value
    End Function

    ''' <summary>grdElectionList: election name → its 受付可否 cell.</summary>
    Private Shared Function Elections(ByVal html As String) As Dictionary(Of String, String)
        ' Each match is a grid row whose cell ending in 選挙 follows another cell. The name is the
        ' key and the cell before it the value. No rows gives an empty dictionary, meaning no
        ' voter is shown; a repeated name would make ToDictionary throw.
        Return Text.RegularExpressions.Regex.Matches(html, "<td>([^<]*)</td><td>([^<]*選挙)</td>").Cast(Of Text.RegularExpressions.Match)() _
            .ToDictionary(Function(m) m.Groups(2).Value, Function(m) m.Groups(1).Value)
    End Function

    <Fact>
    Public Sub AcceptOpensWithUsersPlaceAndEmptySearchFields()
        Using web As WebSession = OpenAccept()
            Assert.EndsWith("/App/Accept.aspx", web.Url.AbsolutePath)
            Assert.Equal("第一投票所", Label(web.Html, "LblVotePlace"))
            Assert.Equal("中央エリア", Label(web.Html, "LblArea"))
            ' FormFields reads the input values of the page's form, so these checks see what the
            ' browser would post back.
            Dim fields As Dictionary(Of String, String) = WebSession.FormFields(web.Html)
            For Each name As String In {"txtPollsCode", "txtBookNum", "txtPageNum", "txtLineNum", "txtNameKana", "txtBirthday"}
                Assert.Equal(String.Empty, fields(name))
            Next
            Assert.Empty(Elections(web.Html))
        End Using
    End Sub

    <Fact>
    Public Sub RollNumberSearchShowsVoterAndWhetherEachElectionCanBeAccepted()
        Using web As WebSession = OpenAccept()
            ' The digits are typed unpadded; the page shows them widened to three digits for the
            ' polls code and two for each of the others.
            Dim html As String = SearchNumber(web, "1", "1", "1", "1")
            Assert.Equal("山田　太郎", Label(html, "lblNameKanji"))
            Assert.Equal("中央町1-1", Label(html, "lblAddress1"))
            Dim fields As Dictionary(Of String, String) = WebSession.FormFields(html)
            Assert.Equal("昭和45年5月5日", fields("txtBirthday"))
            Assert.Equal({"001", "01", "01", "01"}, {fields("txtPollsCode"), fields("txtBookNum"), fields("txtPageNum"), fields("txtLineNum")})
            Assert.Equal(New Dictionary(Of String, String) From {{"市長選挙", "可"}, {"市議会議員選挙", "可"}}, Elections(html))
        End Using
    End Sub

    <Fact>
    Public Sub BarcodeSearchShowsVoterAndFillsTheNumberFieldsFromTheCode()
        Using web As WebSession = OpenAccept()
            ' What App.js sends for Enter in the barcode field holding a whole code (投票区 3 digits, 簿冊, 頁 and 行 2 each).
            web.SetCookie("SearchKind", "2")
            Dim html As String = Search(web, "txtPollsCode", "001010201")
            Assert.Equal("鈴木　一郎", Label(html, "lblNameKanji"))
            Dim fields As Dictionary(Of String, String) = WebSession.FormFields(html)
            Assert.Equal({"001", "01", "02", "01"}, {fields("txtPollsCode"), fields("txtBookNum"), fields("txtPageNum"), fields("txtLineNum")})
        End Using
    End Sub

    <Fact>
    Public Sub KanaAndBirthdaySearchOfSeveralOpensSelectListAndSelectBringsChosenVoterBack()
        Using web As WebSession = OpenAccept()
            ' A kana name and birthday that match more than one voter lead to
            ' AcceptSelectList.aspx instead of showing a voter.
            Dim html As String = Search(web, "txtNameKana", "ｽｽﾞｷ", "txtBirthday", "1980/01/01")
            Assert.EndsWith("/App/AcceptSelectList.aspx", web.Url.AbsolutePath)
            Assert.Contains("鈴木　一郎", html)
            Assert.Contains("鈴木　一朗", html)
            ' The choice is sent in the AcceptList cookie, not as a form field, so the cookie has
            ' to be set before btnSelect is posted.
            web.SetCookie("AcceptList", "0")
            html = web.Post("btnSelect")
            Assert.EndsWith("/App/Accept.aspx", web.Url.AbsolutePath)
            Assert.Equal("鈴木　一郎", Label(html, "lblNameKanji"))
            ' Page 02 is the same roll number the barcode test reaches, so the chosen row is the
            ' voter at 001-01-02-01.
            Assert.Equal("02", WebSession.FormFields(html)("txtPageNum"))
        End Using
    End Sub

    <Fact>
    Public Sub CancelInSelectListReturnsToAcceptWithNoVoter()
        Using web As WebSession = OpenAccept()
            ' The search result is not used; this call only moves the session onto the select
            ' list.
            Search(web, "txtNameKana", "ｽｽﾞｷ", "txtBirthday", "1980/01/01")
            Dim html As String = web.Post("btnCancel")
            Assert.EndsWith("/App/Accept.aspx", web.Url.AbsolutePath)
            Assert.Equal(String.Empty, Label(html, "lblNameKanji"))
            Assert.Empty(Elections(html))
        End Using
    End Sub

    <Fact>
    Public Sub SearchMatchingNobodyShowsNotFoundMessage()
        Using web As WebSession = OpenAccept()
            Dim html As String = SearchNumber(web, "1", "9", "9", "9")
            Assert.Contains("指定された条件に一致する有権者は登録されていません。", html)
            Assert.Equal(String.Empty, Label(html, "lblNameKanji"))
        End Using
    End Sub

    <Fact>
    Public Sub SearchWithEmptyFieldsShowsInputMessage()
        Using web As WebSession = OpenAccept()
            ' With no pairs, all six fields are posted empty.
            Dim html As String = Search(web)
            Assert.Contains("検索条件を入力してください。", html)
            Assert.EndsWith("/App/Accept.aspx", web.Url.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub KanaIsNarrowedToKatakanaAndBirthdayNarrowsTheMatches()
        Using web As WebSession = OpenAccept()
            ' Hiragana input and a birthday written in the era form still reach the select list.
            Search(web, "txtNameKana", "すずき", "txtBirthday", "昭和55年1月1日")
            Assert.EndsWith("/App/AcceptSelectList.aspx", web.Url.AbsolutePath)
        End Using
        ' A new session starts this block on a freshly opened Accept page.
        Using web As WebSession = OpenAccept()
            ' One match of a household's kana name and a birthday shows that voter without the list.
            Assert.Equal("山田　花子", Label(Search(web, "txtNameKana", "ﾔﾏﾀﾞ", "txtBirthday", "1972/08/08"), "lblNameKanji"))
            Assert.EndsWith("/App/Accept.aspx", web.Url.AbsolutePath)
            ' The same kana with a different birthday finds nobody, so the birthday takes part in
            ' the match.
            Assert.Contains("指定された条件に一致する有権者は登録されていません。", Search(web, "txtNameKana", "ﾔﾏﾀﾞ", "txtBirthday", "1980/01/01"))
        End Using
    End Sub

    <Fact>
    Public Sub RollNumberFieldsMustBeFilledFromTheFirstAndBeNumbers()
        Using web As WebSession = OpenAccept()
            ' The book field is left empty while later fields are filled; the page asks for input
            ' and its script puts focus on the first field that is missing.
            Dim html As String = SearchNumber(web, "1", "", "1", "1")
            Assert.Contains("検索条件を入力してください。", html)
            Assert.Contains("$('#txtBookNum').focus();", html)
            ' A non-numeric page number gives a different message, and focus moves to that field.
            html = SearchNumber(web, "1", "1", "X", "1")
            Assert.Contains("使用できない値が入力されています。", html)
            Assert.Contains("$('#txtPageNum').focus();", html)
            Assert.Equal(String.Empty, Label(html, "lblNameKanji"))
        End Using
    End Sub

    <Fact>
    Public Sub VotedElectionAndVoterOfAnotherAreaCannotBeAccepted()
        Using web As WebSession = OpenAccept()
            Dim html As String = SearchNumber(web, "1", "1", "1", "2")
            Assert.Contains("既に以下の受付が済んでいます。", html)
            Assert.Equal(New Dictionary(Of String, String) From {{"市長選挙", "投票済"}, {"市議会議員選挙", "可"}}, Elections(html))
            html = SearchNumber(web, "2", "2", "1", "1")
            Assert.Equal("鈴木　一朗", Label(html, "lblNameKanji"))
            Assert.Contains("この端末で受付を行うことはできません。\u003cbr\u003e南エリア で受付を行ってください。", html)
            ' The choice box of the grid's first row comes out disabled, so nothing can be
            ' accepted for this voter.
            Assert.Matches("id=""grdElectionList_ctl02_chkChoice_0""[^>]*disabled", html)
        End Using
    End Sub

End Class
