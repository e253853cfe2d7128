''' <summary>The host of the VoteStateList tests: app-data.sql and votestate.sql.</summary>
Public Class VoteStateListHost
    Inherits AppHost

    Public Sub New()
        MyBase.New({"votestate.sql"})
    End Sub
End Class

''' <summary>
''' The VoteStateList page's jobs, over HTTP on Tests/Data/votestate.sql: turnout per reporting time (10:00,
''' 12:00, 15:00, 20:00) or summed up to each, for one district or 全市, in TurnoutGV (electors, votes) and
''' TurnoutRateGV (rates). A row reads label|electors|day total|10:00|12:00|15:00|20:00. The grids rest on these rules,
''' each met by a record of the data: a slot takes votes from the previous time up to before its own (203 at 12:00
''' counts at 15:00), the last slot has no upper bound (102 at 16:45 counts at 20:00); only accepted (7), uncancelled
''' votes of the election count (105 cancelled, 204 refused); electors leave out moves 21 and 51 unless a 52 follows
''' (103, 206, 202), 県政 also 11 without 14 (207) but keeps 13 without 14 of those who voted (208); rates are rounded
''' half up to two places, with 100 and 0 bare (2/7 = 28.57, 5/11 = 45.45).
''' </summary>
Public Class VoteStateListTests
    Implements IClassFixture(Of VoteStateListHost)

    Private ReadOnly mHost As VoteStateListHost

    Public Sub New(ByVal host As VoteStateListHost)
        mHost = host
    End Sub

    ''' <summary>Logs in as user1 (place 001, which the district list then shows) and opens the page.</summary>
    Private Function Open() As WebSession
        Dim web As WebSession = mHost.LogIn("user1", "pw1")
        web.Get("VoteStateList.aspx")
        Return web
    End Function

    Private Shared Function Count(ByVal web As WebSession, ByVal place As String, ByVal election As String, ByVal mode As String) As String
        Return web.Post("CountButton", New Dictionary(Of String, String) From {{"CmbPollsPlace", place}, {"CmbElection", election}, {"CountMode", mode}})
    End Function

    ''' <summary>The body rows of a grid, each as its cells' texts joined with "|".</summary>
    Private Shared Function Rows(ByVal html As String, ByVal grid As String) As String()
        Dim table As String = Text.RegularExpressions.Regex.Match(html, "<table[^>]*id=""" & grid & """.*?</table>", Text.RegularExpressions.RegexOptions.Singleline).Value
        Return Text.RegularExpressions.Regex.Matches(table, "<tr>(.*?)</tr>", Text.RegularExpressions.RegexOptions.Singleline).Cast(Of Text.RegularExpressions.Match)().Skip(1).Select(
            Function(row) String.Join("|", Text.RegularExpressions.Regex.Matches(row.Groups(1).Value, "<td>(.*?)</td>", Text.RegularExpressions.RegexOptions.Singleline).Cast(Of Text.RegularExpressions.Match)().Select(
                Function(cell) Net.WebUtility.HtmlDecode(cell.Groups(1).Value).Replace(ChrW(160), "").Trim()))).ToArray()
    End Function

    <Fact>
    Public Sub PerTimeSlotCountsOneDistrictAndAllCityWithGrandTotalsAndRates()
        Using web As WebSession = Open()
            Dim html As String = Count(web, "001", "1", "TimeRadioButton")
            Assert.Contains("<th scope=""col"">10:00</th><th scope=""col"">12:00</th><th scope=""col"">15:00</th><th scope=""col"">20:00</th>", html)
            Assert.Equal({"第一投票所（男）|2|2|1|0|0|1", "第一投票所（女）|2|1|0|1|0|0", "区　計|4|3|1|1|0|1",
                          "合　計（男）|2|2|1|0|0|1", "合　計（女）|2|1|0|1|0|0", "合　計|4|3|1|1|0|1"}, Rows(html, "TurnoutGV"))
            Assert.Equal({"第一投票所（男）|2|100|50.00|0|0|50.00", "第一投票所（女）|2|50.00|0|50.00|0|0", "区　計|4|75.00|25.00|25.00|0|25.00"},
                         Rows(html, "TurnoutRateGV").Take(3))

            html = Count(web, "000", "1", "TimeRadioButton")
            Assert.Equal({"第一投票区（男）|2|2|1|0|0|1", "第一投票区（女）|2|1|0|1|0|0", "区　計|4|3|1|1|0|1",
                          "第二投票区（男）|3|1|0|1|0|0", "第二投票区（女）|4|1|0|0|1|0", "区　計|7|2|0|1|1|0",
                          "合　計（男）|5|3|1|1|0|1", "合　計（女）|6|2|0|1|1|0", "合　計|11|5|1|2|1|1"}, Rows(html, "TurnoutGV"))
            Assert.Equal({"第一投票区（男）|2|100|50.00|0|0|50.00", "第一投票区（女）|2|50.00|0|50.00|0|0", "区　計|4|75.00|25.00|25.00|0|25.00",
                          "第二投票区（男）|3|33.33|0|33.33|0|0", "第二投票区（女）|4|25.00|0|0|25.00|0", "区　計|7|28.57|0|14.29|14.29|0",
                          "合　計（男）|5|60.00|20.00|20.00|0|20.00", "合　計（女）|6|33.33|0|16.67|16.67|0", "合　計|11|45.45|9.09|18.18|9.09|9.09"}, Rows(html, "TurnoutRateGV"))
        End Using
    End Sub

    <Fact>
    Public Sub CumulativeSumsEachSlotUpToItsTime()
        Using web As WebSession = Open()
            Dim html As String = Count(web, "000", "1", "TotalRadioButton")
            Assert.Equal({"第一投票区（男）|2|2|1|1|1|2", "第一投票区（女）|2|1|0|1|1|1", "区　計|4|3|1|2|2|3",
                          "第二投票区（男）|3|1|0|1|1|1", "第二投票区（女）|4|1|0|0|1|1", "区　計|7|2|0|1|2|2",
                          "合　計（男）|5|3|1|2|2|3", "合　計（女）|6|2|0|1|2|2", "合　計|11|5|1|3|4|5"}, Rows(html, "TurnoutGV"))
            Assert.Equal({"合　計（男）|5|60.00|20.00|40.00|40.00|60.00", "合　計（女）|6|33.33|0|16.67|33.33|33.33", "合　計|11|45.45|9.09|27.27|36.36|45.45"},
                         Rows(html, "TurnoutRateGV").Skip(6))
        End Using
    End Sub

    <Fact>
    Public Sub ChangingElectionDistrictOrModeAfterTheFirstCountRecounts()
        Using web As WebSession = Open()
            ' Before the first count the lists do not post back and the grids hold no numbers.
            Assert.DoesNotContain("__doPostBack", Text.RegularExpressions.Regex.Match(web.Html, "<select name=""CmbElection""[^>]*>").Value)
            Assert.Equal("第一投票所（男）||||||", Rows(web.Html, "TurnoutGV")(0))
            Count(web, "000", "1", "TimeRadioButton")
            Assert.Contains("__doPostBack", Text.RegularExpressions.Regex.Match(web.Html, "<select name=""CmbElection""[^>]*>").Value)

            Dim html As String = web.Post("CmbElection", New Dictionary(Of String, String) From {{"CmbElection", "2"}})
            Assert.Equal({"第二投票区（男）|2|1|0|0|1|0", "第二投票区（女）|4|1|1|0|0|0", "区　計|6|2|1|0|1|0",
                          "合　計（男）|4|2|1|0|1|0", "合　計（女）|6|1|1|0|0|0", "合　計|10|3|2|0|1|0"}, Rows(html, "TurnoutGV").Skip(3))
            html = web.Post("CmbPollsPlace", New Dictionary(Of String, String) From {{"CmbPollsPlace", "002"}})
            Assert.Equal({"第二投票所（男）|2|1|0|0|1|0", "第二投票所（女）|4|1|1|0|0|0", "区　計|6|2|1|0|1|0",
                          "合　計（男）|2|1|0|0|1|0", "合　計（女）|4|1|1|0|0|0", "合　計|6|2|1|0|1|0"}, Rows(html, "TurnoutGV"))
            html = web.Post("TotalRadioButton", New Dictionary(Of String, String) From {{"CountMode", "TotalRadioButton"}})
            Assert.Equal({"第二投票所（男）|2|1|0|0|1|1", "第二投票所（女）|4|1|1|1|1|1", "区　計|6|2|1|1|2|2"}, Rows(html, "TurnoutGV").Take(3))
            Assert.Equal("区　計|6|33.33|16.67|16.67|33.33|33.33", Rows(html, "TurnoutRateGV")(2))
        End Using
    End Sub

    <Fact>
    Public Sub ACountReadsVotesAnewAndLeavesACancelledOneOut()
        Using web As WebSession = Open()
            Try
                mHost.Query("INSERT INTO [投票情報] ([個人番号],[名簿区分],[執行日],[選挙ID],[処理ID],[取消日時],[投票状態],[投票処理日時]) VALUES (105,'0','2024/10/27',1,90,NULL,'7','2024/10/27 15:00:00');")
                Assert.Equal("第一投票所（女）|2|2|0|1|0|1", Rows(Count(web, "001", "1", "TimeRadioButton"), "TurnoutGV")(1))
                mHost.Query("UPDATE [投票情報] SET [取消日時]='2024/10/27 15:05:00' WHERE [処理ID]=90;")
                Assert.Equal("第一投票所（女）|2|1|0|1|0|0", Rows(Count(web, "001", "1", "TimeRadioButton"), "TurnoutGV")(1))
            Finally
                mHost.Query("DELETE FROM [投票情報] WHERE [処理ID]=90;")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MoreReportingTimesThanTheMarkupHasColumnsGetColumnsOfTheirOwn()
        Try
            mHost.Query("INSERT INTO [汎用マスタ] ([ID],[CodeI],[DataD]) VALUES " & String.Join(",", Enumerable.Range(5, 21).Select(Function(i) $"('TIM20',{i},'1900/01/01 20:{i - 4:00}:00')")) & ";")
            Using web As WebSession = Open()
                Dim html As String = Count(web, "001", "1", "TimeRadioButton")
                Assert.Contains("<th scope=""col"">20:21</th>", html)
                Assert.Equal(3 + 25, Rows(html, "TurnoutGV")(0).Split("|"c).Length)
            End Using
        Finally
            mHost.Query("DELETE FROM [汎用マスタ] WHERE [ID]='TIM20' AND [CodeI]>4;")
        End Try
    End Sub

    <Fact>
    Public Sub CloseReturnsToAccept()
        Using web As WebSession = Open()
            Count(web, "001", "1", "TimeRadioButton")
            web.Post("CloseButton")
            Assert.EndsWith("/App/Accept.aspx", web.Url.AbsolutePath)
        End Using
    End Sub

End Class
