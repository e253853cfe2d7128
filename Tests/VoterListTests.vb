''' <summary>The host of the VoterList tests: the application on app-data.sql and voterlist.sql.</summary>
Public Class VoterListHost
    Inherits AppHost

    Public Sub New()
        MyBase.New({"voterlist.sql"})
    End Sub
End Class

''' <summary>
''' VoterList and VoterListResult over HTTP, as user1 of place 001 on voterlist.sql: the lists by name
''' order and by reception order, their messages, and the Back buttons; then the rules the lists are built by.
''' </summary>
Public Class VoterListTests
    Implements IClassFixture(Of VoterListHost)

    ''' <summary>
    ''' This is the election list's option value, full-width space included. Tests post it to
    ''' Cmb_Senkyo and later compare the restored field with it.
    ''' </summary>
    Private Const ELECTION_2 As String = "2 　国民審査"
    ''' <summary>
    ''' Only LogIn from the base type is used here.
    ''' </summary>
    Private ReadOnly mHost As AppHost

    Public Sub New(ByVal host As VoterListHost)
        mHost = host
    End Sub

    ''' <summary>Logs in as user1 and opens VoterList, as Accept's button does; optionally switches to name order.</summary>
    Private Function Open(Optional ByVal nameOrder As Boolean = False) As WebSession
        Dim web As WebSession = mHost.LogIn("user1", "pw1")
        web.Get("VoterList.aspx")
        ' The name-order radio is posted as the event target, so the page changes mode in a
        ' postback before Show presses 表示.
        If nameOrder Then web.Post("_optNarabi_0", New Dictionary(Of String, String) From {{"optNarabi", "_optNarabi_0"}})
        Return web
    End Function

    ''' <summary>Presses 表示 with fields changed (name, value, name, value...; Nothing removes a field).</summary>
    Private Shared Function Show(ByVal web As WebSession, ParamArray ByVal fields As String()) As String
        Dim changes As New Dictionary(Of String, String)
        ' The arguments are read in pairs, so an odd count runs past the end of the array. A
        ' Nothing value drops the field, which is how a check box is unchecked.
        For i As Integer = 0 To fields.Length - 1 Step 2
            changes(fields(i)) = fields(i + 1)
        Next
        Return web.Post("btnResult", changes)
    End Function

    ''' <summary>The shown grid's data rows, cells joined by "|".</summary>
    Private Shared Function Rows(ByVal html As String) As List(Of String)
        ' Every tr that has a td anywhere in the page counts, and header rows made only of th are
        ' skipped. Trim also removes non-breaking spaces, so blank cells come out empty, as in
        ' "|||||国民審査".
        Return Text.RegularExpressions.Regex.Matches(html, "<tr>(.*?)</tr>", Text.RegularExpressions.RegexOptions.Singleline).Cast(Of Text.RegularExpressions.Match)().
            Where(Function(m) m.Value.Contains("<td")).
            Select(Function(m) String.Join("|", Text.RegularExpressions.Regex.Matches(m.Groups(1).Value, "<td[^>]*>(.*?)</td>", Text.RegularExpressions.RegexOptions.Singleline).Cast(Of Text.RegularExpressions.Match)().Select(Function(c) Net.WebUtility.HtmlDecode(c.Groups(1).Value).Trim()))).ToList()
    End Function

    ''' <summary>The voters' family names in the order the grid shows them.</summary>
    Private Shared Function Names(ByVal html As String) As String
        Return String.Join(" ", Text.RegularExpressions.Regex.Matches(html, "(\p{IsCJKUnifiedIdeographs}+)　\p{IsCJKUnifiedIdeographs}+<").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value))
    End Function

    <Fact>
    Public Sub NameOrderListsEachVoteOfThePlaceWithTheCheckedStatuses()
        Using web As WebSession = Open(True)
            Dim html As String = Show(web)
            Assert.EndsWith("/App/VoterListResult.aspx", web.Url.AbsolutePath)
            ' With the default boxes 上田 appears only through a 国民審査 record. 井上's second election
            ' gets a row whose personal cells are blank, so there are 7 rows.
            Assert.Equal("青木 井上 上田 遠藤", Names(html))
            Assert.Equal({"001-001-001-02|井上　花子|S60.05.05|女|中央町1-2|衆議院選挙|当日受付|当日", "|||||国民審査|当日受付|代理投票",
                          "001-001-001-03|上田　次郎|H02.03.03|男|中央町1-3|国民審査|当日受付|当日"}, Rows(html).Skip(2).Take(3))
            Assert.Equal(7, Rows(html).Count)
            web.Post("btnBack")
            ' Checking box 5 (期日前) adds 上田's early 衆議院選挙 row, so the count goes from 7 to 8.
            html = Show(web, "Chk_fuzai_5", "on")
            Assert.EndsWith("|上田　次郎|H02.03.03|男|中央町1-3|衆議院選挙|当日受付|期日前", Rows(html)(4))
            Assert.Equal(8, Rows(html).Count)
        End Using
    End Sub

    <Fact>
    Public Sub NameOrderOneRowPerVoterPutsEachElectionInItsColumn()
        Using web As WebSession = Open(True)
            Dim html As String = Show(web, "optKeishiki", "_optKeishiki_1")
            Assert.Equal("青木 井上 遠藤", Names(html))
            ' In one-row form the two elections sit side by side, and the trailing empty cells
            ' belong to columns this voter does not fill.
            Assert.StartsWith("001-001-001-02|井上　花子|S60.05.05|女|中央町1-2|衆院|当日受付|当日|審査|当日受付|代理投票||", Rows(html)(1))
            ' A voter is listed only with a record of each election: 上田's first is early (期日前).
            web.Post("btnBack")
            Assert.Equal("青木 井上 上田 遠藤", Names(Show(web, "Chk_fuzai_5", "on")))
        End Using
    End Sub

    <Fact>
    Public Sub ReceptionOrderByPositionRangeAscendingAndDescending()
        Using web As WebSession = Open()
            ' The end box starts at 3, the number of live records of election 1. Election 2 starts
            ' at 4 (see the test below).
            Assert.Equal("3", WebSession.FormFields(web.Html)("_i_junjo_1"))
            Dim html As String = Show(web)
            Assert.Equal("1|001-001-001-01|青木　一郎|S45.01.01|男|R07.07.20 08:10|衆議院選挙|当日受付|当日", Rows(html)(0))
            Assert.Equal("青木 井上 遠藤", Names(html))
            web.Post("btnBack")
            ' Descending order keeps each voter's position number and reverses the rows, so the
            ' first two characters read 3, 2, 1.
            Assert.Equal({"3|", "2|", "1|"}, Rows(Show(web, "Cmb_sort", "受付順位 降順")).Select(Function(r) r.Substring(0, 2)))
            Assert.Equal("遠藤 井上 青木", Names(web.Html))
            ' Positions are 1-based and the end stops at the last row.
            web.Post("btnBack")
            ' Cmb_sort is not posted here, yet the rows stay descending: Back restored the
            ' previous settings. The end of 9 is cut to the last row, so the result is 3, 2.
            Assert.Equal({"3|", "2|"}, Rows(Show(web, "_i_junjo_0", "2", "_i_junjo_1", "9")).Select(Function(r) r.Substring(0, 2)))
            ' A start of 0 counts from the first row, and the end stays 1-based.
            web.Post("btnBack")
            Assert.Equal("青木 井上", Names(Show(web, "_i_junjo_0", "0", "_i_junjo_1", "2", "Cmb_sort", "受付順位 昇順")))
        End Using
    End Sub

    <Fact>
    Public Sub ReceptionOrderByTimeRangeKeepsBothEnds()
        Using web As WebSession = Open()
            web.Post("_optTime_0", New Dictionary(Of String, String) From {{"optTime", "_optTime_0"}})
            Assert.Equal("青木 井上", Names(Show(web)))
            web.Post("btnBack")
            ' Descending from 8:11 to 20:30 keeps 遠藤 and 井上, and both ends of the range count as
            ' inside it.
            Dim html As String = Show(web, "_i_junjo_0", "8", "_i_hun_0", "11", "_i_junjo_1", "20", "_i_hun_1", "30", "Cmb_sort", "受付順位 降順")
            Assert.Equal("遠藤 井上", Names(html))
            Assert.Equal({"2|", "1|"}, Rows(html).Select(Function(r) r.Substring(0, 2)))
        End Using
    End Sub

    <Fact>
    Public Sub ReceptionOrderOfTheOtherElectionCountsItsOwnLiveRecords()
        Using web As WebSession = Open()
            web.Post("Cmb_Senkyo", New Dictionary(Of String, String) From {{"Cmb_Senkyo", ELECTION_2}})
            Assert.Equal("4", WebSession.FormFields(web.Html)("_i_junjo_1"))
            Dim html As String = Show(web)
            Assert.Equal("青木 井上 上田 遠藤", Names(html))
            ' 遠藤's 20:45 record makes him position 4 in this election.
            Assert.Equal("4|001-001-002-01|遠藤　三郎|S35.06.06|男|R07.07.20 20:45|国民審査|当日受付|当日", Rows(html)(3))
        End Using
    End Sub

    <Fact>
    Public Sub WrongPlaceOrRangeShowsTheMessageAndEmptyPlaceListsEveryPlace()
        Using web As WebSession = Open()
            ' An unknown place code and a code containing a quote both give the no-data message,
            ' and the browser stays on VoterList.
            For Each place As String In {"009", "0'1"}
                Assert.Contains("jAlert('該当データがありませんでした。", Show(web, "_txt_tok_0", place))
                Assert.EndsWith("/App/VoterList.aspx", web.Url.AbsolutePath)
            Next
            ' A range of 5 to 9 lies past the 3 rows, which gives a different message from an
            ' unknown place.
            Assert.Contains("jAlert('該当者はおりません。", Show(web, "_txt_tok_0", "001", "_i_junjo_0", "5", "_i_junjo_1", "9"))
            ' Posting _i_junjo_1 as the event target checks the start-before-end order on the
            ' postback alone, without 表示.
            Assert.Contains("【少ない ＜ 多い】でお願いします。", web.Post("_i_junjo_1", New Dictionary(Of String, String) From {{"_i_junjo_0", "3"}, {"_i_junjo_1", "2"}}))
            ' 太田, who never shows in the place-001 lists, appears, because an empty place box
            ' covers all places.
            Assert.Equal("青木 井上 太田", Names(Show(web, "_txt_tok_0", "", "_i_junjo_0", "1", "_i_junjo_1", "3")))
        End Using
    End Sub

    <Fact>
    Public Sub RangeBoxesAreClampedAndPadded()
        Using web As WebSession = Open()
            web.Post("_optTime_0", New Dictionary(Of String, String) From {{"optTime", "_optTime_0"}})
            Dim fields = WebSession.FormFields(web.Post("_i_hun_1", New Dictionary(Of String, String) From {{"_i_junjo_0", "x"}, {"_i_hun_0", "5"}, {"_i_junjo_1", "30"}, {"_i_hun_1", "75"}}))
            ' In time mode the boxes become "x" → 1, 5 → "05", 30 → 23 and 75 → 59.
            Assert.Equal({"1", "05", "23", "59"}, {fields("_i_junjo_0"), fields("_i_hun_0"), fields("_i_junjo_1"), fields("_i_hun_1")})
            web.Post("_optTime_1", New Dictionary(Of String, String) From {{"optTime", "_optTime_1"}})
            ' In position mode the end box stops at 32767, the largest signed 16-bit integer.
            Assert.Equal("32767", WebSession.FormFields(web.Post("_i_junjo_1", New Dictionary(Of String, String) From {{"_i_junjo_1", "99999"}}))("_i_junjo_1"))
        End Using
    End Sub

    <Fact>
    Public Sub StatusBoxesEachAddTheirOwnStatus()
        ' The order matches Chk_fuzai_0 to Chk_fuzai_5.
        Dim statuses As String() = {"受理済", "交付済", "返票済", "交付取消", "受理取消", "期日前"}
        Using web As WebSession = Open(True)
            For box As Integer = 0 To 5
                Dim fields As New List(Of String)
                For other As Integer = 0 To 5
                    ' The chosen box is sent as "on" and every other box is removed, so exactly
                    ' one box is checked.
                    fields.AddRange({"Chk_fuzai_" & other, If(other = box, "on", Nothing)})
                Next
                Dim html As String = Show(web, fields.ToArray())
                ' Where keeps list order, so equality with a one-item array proves that only the
                ' checked box's status ends a row.
                Assert.Equal({statuses(box)}, statuses.Where(Function(s) Rows(html).Any(Function(r) r.EndsWith("|" & s))))
                web.Post("btnBack")
            Next
        End Using
    End Sub

    <Fact>
    Public Sub BackOnResultReturnsToVoterListWithTheSettingsKept()
        Using web As WebSession = Open(True)
            Show(web, "Chk_fuzai_5", "on", "optKeishiki", "_optKeishiki_1")
            web.Post("btnBack")
            Assert.EndsWith("/App/VoterList.aspx", web.Url.AbsolutePath)
            Dim fields = WebSession.FormFields(web.Html)
            Assert.Equal({"_optNarabi_0", "on", "_optKeishiki_1"}, {fields("optNarabi"), fields("Chk_fuzai_5"), fields("optKeishiki")})
        End Using
        Using web As WebSession = Open()
            web.Post("_optTime_0", New Dictionary(Of String, String) From {{"optTime", "_optTime_0"}})
            ' This second session checks the same round trip for the position-free time mode and
            ' election 2.
            Show(web, "Cmb_Senkyo", ELECTION_2, "Cmb_sort", "受付順位 降順", "_i_junjo_0", "8", "_i_hun_0", "11", "_i_junjo_1", "20", "_i_hun_1", "45")
            Assert.EndsWith("/App/VoterListResult.aspx", web.Url.AbsolutePath)
            web.Post("btnBack")
            Dim fields = WebSession.FormFields(web.Html)
            Assert.Equal({"_optNarabi_1", ELECTION_2, "受付順位 降順", "_optTime_0", "8", "11", "20", "45"},
                         {fields("optNarabi"), fields("Cmb_Senkyo"), fields("Cmb_sort"), fields("optTime"), fields("_i_junjo_0"), fields("_i_hun_0"), fields("_i_junjo_1"), fields("_i_hun_1")})
            ' The settings are used once: the next visit starts from the defaults.
            fields = WebSession.FormFields(web.Get("VoterList.aspx"))
            ' Reloading the page shows the restored settings are gone: position mode, with range 1
            ' to 3.
            Assert.Equal({"_optTime_1", "1", "3"}, {fields("optTime"), fields("_i_junjo_0"), fields("_i_junjo_1")})
        End Using
    End Sub

    <Fact>
    Public Sub BackOnVoterListGoesToAccept()
        Using web As WebSession = Open()
            web.Post("btnBack")
            Assert.EndsWith("/App/Accept.aspx", web.Url.AbsolutePath)
        End Using
    End Sub

End Class
