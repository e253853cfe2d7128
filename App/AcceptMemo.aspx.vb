''' <summary>
''' 申し送り画面：受付画面で表示中の選挙人のメモ（選挙人台帳.メモ、getMemoText が読む項目）を表示する。
''' 戻るは Accept.aspx へのリンク。
''' </summary>
Public Class AcceptMemo
    Inherits FormBasis
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lblNameKanji As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Shows the voter's kanji name and memo, HTML-encoded so any markup stored in them appears as
    ''' plain text.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' 受付画面が Session("VoterData") の 7 番目に置いた選挙人台帳の行（Accept.Search.vb searchVoter）
        Dim voterData As ArrayList = TryCast(Session("VoterData"), ArrayList)
        ' With no list in the session, both labels keep their markup text.
        If voterData Is Nothing Then Exit Sub
        ' Throws if the list has fewer than eight items or item 7 is not a DataRow.
        Dim datVoter As DataRow = DirectCast(voterData(7), DataRow)
        lblNameKanji.Text = Server.HtmlEncode(GetString(datVoter("漢字氏名")))
        lblMemo.Text = Server.HtmlEncode(GetString(datVoter("メモ")))
    End Sub
End Class
