<%@ Page Language="C#" AutoEventWireup="false" Inherits="Accept" EnableEventValidation="false" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>当日投票受付｜当日投票システム</title>
    <link rel="stylesheet" href="Scripts/App.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/js-cookie/dist/js.cookie.min.js"></script>
    <script src="Scripts/App.js"></script>
    <style type="text/css">
        body { font-family: sans-serif; margin: 8px; }
        #divHeader { padding: 4px 8px; background-color: #f5c431; }
        #divHeader span { margin-right: 24px; }
        #divLeft { float: left; width: 660px; }
        #divRight { margin-left: 680px; }
        #divButtons { clear: both; padding-top: 12px; }
        #divButtons a, #pnlAccept a, #btnSearch, #btnFamily { display: inline-block; min-width: 64px; margin: 2px; padding: 4px 8px; text-align: center; border: 1px solid #555; border-radius: 4px; background-color: #eee; color: #000; text-decoration: none; vertical-align: top; }
        a.btn_mukou, a[disabled] { color: #999 !important; background-color: #f4f4f4 !important; }
        table.fields td { padding: 2px 6px; vertical-align: top; }
        #tblNumberField td { padding: 2px 4px; }
        #tblJournal td { padding: 1px 6px; border-bottom: 1px solid #ccc; }
        td.male { background-color: #3875d7; }
        td.female { background-color: #d73875; }
        .grid { border-collapse: collapse; margin-top: 8px; }
        .grid th, .grid td { border: 1px solid #999; padding: 2px 4px; }
        #imgAccept { display: none; }
    </style>
</head>
<body>
    <audio id="audioInfo" preload="none"></audio>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePartialRendering="false" />
        <div id="divHeader">
            <asp:Label ID="LblNow" runat="server" />
            <asp:Label ID="LblArea" runat="server" />
            <asp:Label ID="LblVotePlace" runat="server" />
        </div>

        <div id="divLeft">
            <!-- 番号入力欄：列の順（投票区・簿冊・頁・行・性別・執行ID・執行日・町名）はAccept.Search.vbの表示列と同じ -->
            <table id="tblNumberField" runat="server" width="640">
                <tr runat="server">
                    <td runat="server"><asp:Label ID="lblPollsCode" runat="server" Text="投票区" /></td>
                    <td runat="server"><asp:Label ID="lblBookNum" runat="server" Text="簿冊" /></td>
                    <td runat="server"><asp:Label ID="lblPageNum" runat="server" Text="ページ" /></td>
                    <td runat="server"><asp:Label ID="lblLineNum" runat="server" Text="行" /></td>
                    <td runat="server"><asp:Label ID="lblGenderCode" runat="server" Text="性別" /></td>
                    <td runat="server"><asp:Label ID="lblExeDayID" runat="server" Text="執行ID" /></td>
                    <td runat="server"><asp:Label ID="lblExecuteDay" runat="server" Text="執行日" /></td>
                    <td runat="server"><asp:Label ID="lblHTownName" runat="server" Text="町名" /></td>
                </tr>
                <tr runat="server">
                    <td runat="server"><asp:TextBox ID="txtPollsCode" runat="server" style="width:70px;" /></td>
                    <td runat="server"><asp:TextBox ID="txtBookNum" runat="server" style="width:70px;" /></td>
                    <td runat="server"><asp:TextBox ID="txtPageNum" runat="server" style="width:70px;" /></td>
                    <td runat="server"><asp:TextBox ID="txtLineNum" runat="server" style="width:70px;" /></td>
                    <td runat="server"><asp:TextBox ID="txtGenderCode" runat="server" style="width:50px;" /></td>
                    <td runat="server"><asp:TextBox ID="txtExeDayID" runat="server" style="width:50px;" /></td>
                    <td runat="server"><asp:TextBox ID="txtExecuteDay" runat="server" style="width:90px;" /></td>
                    <td runat="server"><asp:Label ID="lblTownName" runat="server" style="width:150px; display:inline-block;" /></td>
                </tr>
            </table>

            <table class="fields">
                <tr>
                    <td><asp:Label ID="lblHNameKana" runat="server" Text="カナ氏名" /></td>
                    <td><asp:TextBox ID="txtNameKana" runat="server" style="width:260px;" /></td>
                    <td rowspan="2">
                        <asp:LinkButton ID="btnSearch" runat="server" Text="検索" />
                        <asp:LinkButton ID="btnFamily" runat="server" Text="家族全員" />
                    </td>
                </tr>
                <tr>
                    <td><asp:Label ID="lblHNameKanji" runat="server" Text="漢字氏名" /></td>
                    <td id="tdNameKanji" runat="server">
                        <asp:Label ID="lblNameKanji" runat="server" />
                        <asp:TextBox ID="txtNameKanji" runat="server" style="width:260px;" />
                    </td>
                </tr>
                <tr>
                    <td><asp:Label ID="lblHBirthday" runat="server" Text="生年月日" /></td>
                    <td>
                        <asp:TextBox ID="txtBirthday" runat="server" style="width:160px;" />
                        <asp:HiddenField ID="txtHideDate" runat="server" />
                        <asp:Label ID="lblHAge" runat="server" Text="年齢" />
                        <asp:Label ID="lblAge" runat="server" />
                    </td>
                </tr>
                <tr>
                    <td><asp:Label ID="lblHGender" runat="server" Text="性別" /></td>
                    <td>
                        <asp:Label ID="lblGender" runat="server" />
                        <asp:TextBox ID="txtGender" runat="server" style="width:60px;" />
                    </td>
                </tr>
            </table>

            <!-- 受付履歴：行ごとに lblBasisTime/Name/State と行番号。0行目の文字は時刻書式と氏名・状態の最大文字数（Journal.vb） -->
            <div id="divJournal" runat="server">
                <asp:Table ID="tblJournal" runat="server">
                    <asp:TableRow>
                        <asp:TableCell><asp:Label ID="lblBasisTime0" runat="server" Text="HH:mm" /></asp:TableCell>
                        <asp:TableCell><asp:Label ID="lblBasisName0" runat="server" Text="ＷＷＷＷＷＷＷＷＷＷＷＷＷＷＷＷＷＷＷＷ" /></asp:TableCell>
                        <asp:TableCell HorizontalAlign="Right"><asp:Label ID="lblBasisState0" runat="server" Text="ＷＷＷＷ" /></asp:TableCell>
                    </asp:TableRow>
                    <asp:TableRow>
                        <asp:TableCell><asp:Label ID="lblBasisTime1" runat="server" /></asp:TableCell>
                        <asp:TableCell><asp:Label ID="lblBasisName1" runat="server" /></asp:TableCell>
                        <asp:TableCell HorizontalAlign="Right"><asp:Label ID="lblBasisState1" runat="server" /></asp:TableCell>
                    </asp:TableRow>
                    <asp:TableRow>
                        <asp:TableCell><asp:Label ID="lblBasisTime2" runat="server" /></asp:TableCell>
                        <asp:TableCell><asp:Label ID="lblBasisName2" runat="server" /></asp:TableCell>
                        <asp:TableCell HorizontalAlign="Right"><asp:Label ID="lblBasisState2" runat="server" /></asp:TableCell>
                    </asp:TableRow>
                    <asp:TableRow>
                        <asp:TableCell><asp:Label ID="lblBasisTime3" runat="server" /></asp:TableCell>
                        <asp:TableCell><asp:Label ID="lblBasisName3" runat="server" /></asp:TableCell>
                        <asp:TableCell HorizontalAlign="Right"><asp:Label ID="lblBasisState3" runat="server" /></asp:TableCell>
                    </asp:TableRow>
                    <asp:TableRow>
                        <asp:TableCell><asp:Label ID="lblBasisTime4" runat="server" /></asp:TableCell>
                        <asp:TableCell><asp:Label ID="lblBasisName4" runat="server" /></asp:TableCell>
                        <asp:TableCell HorizontalAlign="Right"><asp:Label ID="lblBasisState4" runat="server" /></asp:TableCell>
                    </asp:TableRow>
                </asp:Table>
            </div>
        </div>

        <div id="divRight">
            <asp:UpdatePanel ID="pnlRight" runat="server">
                <ContentTemplate>
                    <table class="fields">
                        <tr>
                            <td><asp:Label ID="lblHPollsName" runat="server" Text="投票区" /></td>
                            <td><asp:Label ID="lblPollsName" runat="server" /></td>
                            <td><asp:Label ID="lblHCountingName" runat="server" Text="開票区" /></td>
                            <td><asp:Label ID="lblCountingName" runat="server" /></td>
                        </tr>
                        <tr>
                            <td><asp:Label ID="lblHAddress" runat="server" Text="住所" /></td>
                            <td colspan="3">
                                <asp:Label ID="lblAddress1" runat="server" /><br />
                                <asp:Label ID="lblAddress2" runat="server" />
                            </td>
                        </tr>
                        <tr>
                            <td>属性</td>
                            <td><asp:Label ID="lblAttribute" runat="server" /></td>
                            <td>入場券</td>
                            <td><asp:Label ID="lblTicketState" runat="server" /></td>
                        </tr>
                        <tr>
                            <td>異動</td>
                            <td colspan="3"><asp:Label ID="lblChangeState" runat="server" /></td>
                        </tr>
                    </table>

                    <!-- 列の順は Accept.ShowData.vb の dat受付一覧（17列）。選択のCheckBoxは Cells(0).Controls(1) -->
                    <asp:GridView ID="grdElectionList" runat="server" AutoGenerateColumns="false" CssClass="grid">
                        <Columns>
                            <asp:TemplateField HeaderText="選択">
                                <ItemTemplate>
                                    <asp:CheckBox ID="chkChoice" runat="server" AutoPostBack="true" OnCheckedChanged="chkChoice_CheckedChanged" />
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:BoundField DataField="受付可否" HeaderText="受付可否" />
                            <asp:BoundField DataField="選挙名" HeaderText="選挙名" />
                            <asp:BoundField DataField="受理日時" HeaderText="受理日時" />
                            <asp:BoundField DataField="受付場所" HeaderText="受付場所" />
                            <asp:BoundField DataField="男" HeaderText="男" />
                            <asp:BoundField DataField="女" HeaderText="女" />
                            <asp:BoundField DataField="計" HeaderText="計" />
                            <asp:BoundField DataField="交付日" HeaderText="交付日" />
                            <asp:BoundField DataField="受付区分" HeaderText="受付区分" />
                            <asp:BoundField DataField="投票事由" HeaderText="投票事由" />
                            <asp:BoundField DataField="投票方法" HeaderText="投票方法" />
                            <asp:BoundField DataField="投票立会人1" HeaderText="投票立会人1" />
                            <asp:BoundField DataField="投票立会人2" HeaderText="投票立会人2" />
                            <asp:BoundField DataField="代理事由" HeaderText="代理事由" />
                            <asp:BoundField DataField="代理補助者氏名1" HeaderText="代理補助者1" />
                            <asp:BoundField DataField="代理補助者氏名2" HeaderText="代理補助者2" />
                        </Columns>
                    </asp:GridView>

                    <asp:UpdatePanel ID="udpnlVoteList" runat="server">
                        <ContentTemplate>
                            <asp:Panel ID="pnlVoteList" runat="server">
                                <asp:GridView ID="grdVoteList" runat="server" AutoGenerateColumns="false" CssClass="grid" Visible="false">
                                    <Columns>
                                        <asp:BoundField DataField="選挙名" HeaderText="選挙名" />
                                        <asp:BoundField DataField="男" HeaderText="男" />
                                        <asp:BoundField DataField="女" HeaderText="女" />
                                        <asp:BoundField DataField="計" HeaderText="計" />
                                    </Columns>
                                </asp:GridView>
                            </asp:Panel>
                        </ContentTemplate>
                    </asp:UpdatePanel>

                    <asp:Panel ID="pnlAccept" runat="server">
                        <p>
                            受付日 <asp:TextBox ID="txtAcceptDay" runat="server" style="width:160px;" />
                        </p>
                        <!-- 投票方法：rdoWayの末尾の数字が投票方法コード（1:一般 2:点字 3:代理） -->
                        <asp:Panel ID="pnlWay" runat="server">
                            <asp:RadioButton ID="rdoWay1" runat="server" GroupName="way" />
                            <label id="lblWay1" runat="server" for="rdoWay1">一般</label>
                            <asp:RadioButton ID="rdoWay2" runat="server" GroupName="way" />
                            <label id="lblWay2" runat="server" for="rdoWay2">点字</label>
                            <asp:RadioButton ID="rdoWay3" runat="server" GroupName="way" />
                            <label id="lblWay3" runat="server" for="rdoWay3">代理</label>
                        </asp:Panel>
                        <p>
                            <asp:Image ID="imgAccept" runat="server" AlternateText="受付" />
                            <asp:LinkButton ID="btnAccept" runat="server" Text="受付" />
                        </p>
                    </asp:Panel>
                </ContentTemplate>
            </asp:UpdatePanel>
        </div>

        <div id="divButtons">
            <asp:LinkButton ID="btn1" runat="server" Text="再検索" />
            <asp:LinkButton ID="btn2" runat="server" Text="全て<br />クリア" />
            <asp:LinkButton ID="btn3" runat="server" Text="カナ氏名<br />クリア" />
            <asp:LinkButton ID="btn4" runat="server" Text="番号<br />クリア" />
            <asp:LinkButton ID="btn5" runat="server" Text="拒否" />
            <asp:LinkButton ID="btn6" runat="server" Text="投票数" />
            <asp:LinkButton ID="btn7" runat="server" Text="投票状況" />
            <asp:LinkButton ID="btn8" runat="server" Text="代理" />
            <asp:LinkButton ID="btn9" runat="server" Text="取消" />
            <asp:LinkButton ID="btn10" runat="server" Text="選挙人名簿" />
            <asp:LinkButton ID="btn11" runat="server" Text="ログアウト" />
            <asp:LinkButton ID="btn12" runat="server" Text="終了" OnClientClick="window.open('about:blank', '_self').close(); return false;" />
        </div>
    </form>
</body>
</html>
