''' <summary>The Login page's jobs, over HTTP against the application as start.sh serves it.</summary>
Public Class LoginTests
    Implements IClassFixture(Of AppHost)

    ''' <summary>
    ''' xUnit shares one AppHost with app-data.sql alone across the class.
    ''' </summary>
    Private ReadOnly mHost As AppHost

    Public Sub New(ByVal host As AppHost)
        mHost = host
    End Sub

    ''' <summary>
    ''' Getting the page first gives the session the Login form that the post then sends.
    ''' </summary>
    Private Function LogIn(ByVal web As WebSession, ByVal id As String, ByVal password As String) As String
        web.Get("Login.aspx")
        Return web.Post("btnLogin", New Dictionary(Of String, String) From {{"txtLoginID", id}, {"txtPassword", password}})
    End Function

    <Fact>
    Public Sub LoginPageConnectsAndShowsIdPasswordAndButton()
        Using web As WebSession = mHost.NewSession()
            Dim html As String = web.Get("Login.aspx")
            Assert.Contains("id=""txtLoginID""", html)
            Assert.Contains("id=""txtPassword""", html)
            Assert.Contains("id=""btnLogin""", html)
        End Using
    End Sub

    <Fact>
    Public Sub UserInSencomLogsInAndGoesToAccept()
        Using web As WebSession = mHost.NewSession()
            LogIn(web, "user1", "pw1")
            Assert.EndsWith("/App/Accept.aspx", web.Url.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsErrorAndMoreThanThreeFailuresClosePage()
        ' All attempts share one session. The first three stay on Login with the error; the fourth
        ' response carries the script that closes the window.
        Using web As WebSession = mHost.NewSession()
            For attempt As Integer = 1 To 3
                Dim html As String = LogIn(web, "user1", "wrong")
                Assert.EndsWith("/App/Login.aspx", web.Url.AbsolutePath)
                Assert.Contains("パスワードが違います。", html)
                Assert.DoesNotContain("window.open('about:blank', '_self').close()", html)
            Next
            Assert.Contains("window.open('about:blank', '_self').close()", LogIn(web, "user1", "wrong"))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownUserIsRefused()
        Using web As WebSession = mHost.NewSession()
            Assert.Contains("指定されたユーザーIDは登録されていません。", LogIn(web, "nobody", "pw1"))
            Assert.EndsWith("/App/Login.aspx", web.Url.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub GomaGoesToSettingUserAccount()
        Using web As WebSession = mHost.NewSession()
            ' goma logs in with an empty password and goes to SettingUserAccount.aspx, not to
            ' Accept.aspx.
            LogIn(web, "goma", "")
            Assert.EndsWith("/App/SettingUserAccount.aspx", web.Url.AbsolutePath)
        End Using
    End Sub

    <Fact>
    Public Sub RequestWithoutLoginIsSentToLoginWhateverItsReferer()
        ' A plain HttpClient has no session cookie and follows redirects, so
        ' RequestMessage.RequestUri is the page it ended on.
        Using client As New Net.Http.HttpClient()
            Dim response = client.GetAsync(mHost.BaseUrl & "VoterList.aspx").Result
            Assert.EndsWith("/App/Login.aspx", response.RequestMessage.RequestUri.AbsolutePath)
            ' A Referer from inside the application does not get past the login check.
            client.DefaultRequestHeaders.Referrer = New Uri(mHost.BaseUrl & "Accept.aspx")
            response = client.GetAsync(mHost.BaseUrl & "VoterList.aspx").Result
            Assert.EndsWith("/App/Login.aspx", response.RequestMessage.RequestUri.AbsolutePath)
        End Using
    End Sub

End Class
