Public Class SettingsHost : Inherits AppHost
    Public Sub New()
        MyBase.New({"settings.sql"})
    End Sub
End Class

''' <summary>The account settings pages' jobs, over HTTP: CSV export and import of users, places and areas, log out, the two empty pages.</summary>
Public Class SettingsTests
    Implements IClassFixture(Of SettingsHost)

    Private ReadOnly mHost As SettingsHost
    Private Const UserHeader As String = "番号,ユーザーID,パスワード,グループ,エリアコード,場所ID"
    Private Shared ReadOnly ShiftJis As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>The W8 rows of app-data.sql and settings.sql as the export writes them (and an import restores them).</summary>
    Private Shared ReadOnly Original As New Dictionary(Of String, String) From {
        {"エリア情報", "エリアコード,エリア名称" & vbCrLf & "01,中央エリア" & vbCrLf & "02,南エリア" & vbCrLf},
        {"場所情報", "場所ID,場所名,全市,中央エリア,南エリア" & vbCrLf & "000,全投票所,1,0,0" & vbCrLf & "001,第一投票所,0,1,0" & vbCrLf & "002,第二投票所,0,1,1" & vbCrLf},
        {"ユーザー情報", UserHeader & vbCrLf & "1,user1,pw1,G1,01,001" & vbCrLf & "2,user2,pw2,G1,01,001" & vbCrLf}}

    Public Sub New(ByVal host As SettingsHost)
        mHost = host
    End Sub

    ''' <summary>Logs in with the ID "goma", which leads to SettingUserAccount.aspx.</summary>
    Private Function OpenSettings() As WebSession
        Dim web As WebSession = mHost.LogIn("goma", "")
        Assert.EndsWith("/App/SettingUserAccount.aspx", web.Url.AbsolutePath)
        Return web
    End Function

    ''' <summary>Posts the page's form with content of its own (the session's cookie and Referer kept), as a browser's download or upload does.</summary>
    Private Function Send(ByVal web As WebSession, ByVal content As Net.Http.HttpContent) As Net.Http.HttpResponseMessage
        Using client As New Net.Http.HttpClient(New Net.Http.HttpClientHandler With {.UseCookies = False})
            Dim request As New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Post, web.Url) With {.Content = content}
            request.Headers.Referrer = web.Url
            request.Headers.Add("Cookie", "ASP.NET_SessionId=" & web.Cookie("ASP.NET_SessionId"))
            Return client.SendAsync(request).Result
        End Using
    End Function

    ''' <summary>Exports one kind: the response with its body read as Shift_JIS.</summary>
    Private Function Export(ByVal web As WebSession, ByVal kind As String, ByRef csv As String) As Net.Http.HttpResponseMessage
        Dim fields As Dictionary(Of String, String) = WebSession.FormFields(web.Html)
        fields("__EVENTTARGET") = "btnOutput1"
        fields("ddlOutput") = kind
        Dim response As Net.Http.HttpResponseMessage = Send(web, New Net.Http.FormUrlEncodedContent(fields))
        csv = ShiftJis.GetString(response.Content.ReadAsByteArrayAsync().Result)
        Return response
    End Function

    ''' <summary>Uploads csv (written in Shift_JIS) as fileName through fupCSV and btnInput; returns the page shown after it.</summary>
    Private Function Import(ByVal web As WebSession, ByVal fileName As String, ByVal csv As String) As String
        Dim content As New Net.Http.MultipartFormDataContent()
        Dim fields As Dictionary(Of String, String) = WebSession.FormFields(web.Html)
        fields("__EVENTTARGET") = "btnInput"
        For Each pair In fields
            content.Add(New Net.Http.StringContent(pair.Value), """" & pair.Key & """")
        Next
        Dim file As New Net.Http.ByteArrayContent(ShiftJis.GetBytes(csv))
        ' The header is written as Latin-1: these characters carry the name's UTF-8 bytes, as a browser sends them.
        file.Headers.TryAddWithoutValidation("Content-Disposition", "form-data; name=""fupCSV""; filename=""" & Text.Encoding.GetEncoding(28591).GetString(Text.Encoding.UTF8.GetBytes(fileName)) & """")
        content.Add(file)
        web.Html = Send(web, content).Content.ReadAsStringAsync().Result
        Return web.Html
    End Function

    ''' <summary>The SENCOM W8 rows of one c_key, one line per row.</summary>
    Private Function Rows(ByVal key As String) As String
        Return String.Join(vbLf, mHost.Query("SELECT [c_skey],[c_data],[c_swk],[c_ad],[c_ad1],[c_ad2] FROM [SENCOM] WHERE [c_id] = 'W8' AND [c_key] = '" & key & "' ORDER BY [c_skey]").Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)))
    End Function

    <Fact>
    Public Sub ExportWritesEachKindAsShiftJisCsvNamedByTimeAndKind()
        Using web As WebSession = OpenSettings()
            For Each kind As String In Original.Keys
                Dim csv As String = Nothing
                Dim response = Export(web, kind, csv)
                Assert.Matches("^\d{12}_" & kind & "\.csv$", Net.WebUtility.UrlDecode(response.Content.Headers.ContentDisposition.FileName))
                Assert.Equal(Original(kind), csv)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ImportReplacesTheRowsOfEachKindAndShowsCompletion()
        Using web As WebSession = OpenSettings()
            ' Codes are widened (area "1" → "01", place "9" → "009"); 全市 makes "*", several areas a comma list; a password may be empty.
            Assert.Contains("エリア情報の登録が完了しました。", Import(web, "エリア情報.csv", "エリアコード,エリア名称" & vbCrLf & "1,北エリア" & vbCrLf & "03,東エリア" & vbCrLf))
            Assert.Equal("01,北エリア,,,," & vbLf & "03,東エリア,,,,", Rows("2"))
            Assert.Contains("場所情報の登録が完了しました。", Import(web, "新_場所情報.csv", "場所ID,場所名,全市,北エリア,東エリア" & vbCrLf & "9,全域,1,0,0" & vbCrLf & "010,北東投票所,0,1,1" & vbCrLf))
            Assert.Equal("009,全域,,,*," & vbLf & "010,北東投票所,,,01,03,", Rows("1"))
            Assert.Contains("ユーザー情報の登録が完了しました。", Import(web, "ユーザー情報.csv", UserHeader & vbCrLf & "1,admin,,G1,*,9" & vbCrLf & "2,user9,pw9,G1,3,010" & vbCrLf))
            Assert.Equal("1,admin,,G1,*,009" & vbLf & "2,user9,pw9,G1,03,010", Rows("0"))
            ' The exported files bring the first rows back (the other tests read them).
            For Each kind As String In Original.Keys
                Assert.Contains(kind & "の登録が完了しました。", Import(web, kind & ".csv", Original(kind)))
            Next
        End Using
    End Sub

    ''' <summary>Imports a file that must be refused: the dialog lists the messages and no W8 row changes.</summary>
    Private Sub AssertRefused(ByVal fileName As String, ByVal csv As String, ByVal ParamArray messages As String())
        Using web As WebSession = OpenSettings()
            Dim before As String = Rows("0") & Rows("1") & Rows("2")
            Dim html As String = Import(web, fileName, csv)
            For Each message As String In messages
                Assert.Contains(message, html)
            Next
            Assert.DoesNotContain("の登録が完了しました。", html)
            Assert.Equal(before, Rows("0") & Rows("1") & Rows("2"))
        End Using
    End Sub

    <Fact>
    Public Sub ImportOfUsersWithUnknownGroupAreaOrPlaceShowsErrorListAndChangesNothing()
        AssertRefused("ユーザー情報.csv", UserHeader & vbCrLf & "1,u1,p,G9,01,001" & vbCrLf & "2,u2,p,G1,05,001" & vbCrLf & "3,u3,p,G1,01,999" & vbCrLf,
                      "1行目：使用出来ないグループが入力されています。", "2行目：使用出来ないエリアコードが入力されています。", "3行目：使用出来ない場所IDが入力されています。")
    End Sub

    <Theory>
    <InlineData("ユーザー情報.csv", UserHeader & "|x,u1,p,G1,01,001|2,abcdefghijklmnopqrstu,p,G1,01,001|3,u3,p,,01,001|4,u4,p,G1,AB,001|5,u5,p,G1,123,001",
                "1行目：番号に使用できない値が入力されています。|2行目：ユーザーIDの値が最大文字数を超えています。|3行目：グループの値を入力してください。|4行目：エリアコードに使用できない値が入力されています。|5行目：エリアコードの値が最大文字数を超えています。")>
    <InlineData("場所情報.csv", "場所ID,場所名,全市,中央エリア|001,第一投票所,0,0", "1行目：使用出来ないエリアが入力されています。")>
    <InlineData("エリア情報.csv", "エリアコード,エリア名称|05,西エリア|05,北エリア", "2行目処理中にエラーが発生しました。")>
    <InlineData("エリア情報.txt", "エリアコード,エリア名称|05,西エリア", "CSVファイルを選択してください。")>
    Public Sub ImportRefusesBadFieldsRowsWithoutAreaFailedWritesAndNonCsvFiles(ByVal fileName As String, ByVal lines As String, ByVal messages As String)
        AssertRefused(fileName, lines.Replace("|", vbCrLf) & vbCrLf, messages.Split("|"c))
    End Sub

    <Fact>
    Public Sub LogOutGoesToLogin()
        Using web As WebSession = OpenSettings()
            web.Post("btnLogOut")
            Assert.EndsWith("/App/Login.aspx", web.Url.AbsolutePath)
        End Using
    End Sub

    <Theory>
    <InlineData("SettingArea.aspx", "エリア設定")>
    <InlineData("SettingPolls.aspx", "投票所設定")>
    Public Sub EmptySettingPageOpens(ByVal page As String, ByVal title As String)
        Using web As WebSession = mHost.LogIn("goma", "")
            Dim html As String = web.Get(page)
            Assert.Equal(Net.HttpStatusCode.OK, web.Status)
            Assert.EndsWith("/App/" & page, web.Url.AbsolutePath)
            Assert.Contains(title & "｜当日投票システム", html)
            Assert.Contains("<form method=""post"" action=""" & page & """ id=""form1"">", html)
        End Using
    End Sub

End Class
