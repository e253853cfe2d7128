<%@ Page Language="C#" AutoEventWireup="false" Inherits="VoterListResult" ClientIDMode="Static" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>受付者一覧（結果）｜当日投票システム</title>
    <link rel="stylesheet" href="Scripts/App.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/js-cookie/dist/js.cookie.min.js"></script>
    <script src="Scripts/App.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <h1>受付者一覧</h1>
        <p><asp:Label ID="LblNow" runat="server" /></p>
        <p><asp:LinkButton ID="btnBack" runat="server" Text="戻る" /></p>
        <asp:Panel ID="pnlResultList" runat="server">
            <!-- Column order follows the grdCol enum of VoterListResult.aspx.vb. -->
            <asp:GridView ID="grdResultList" runat="server" AutoGenerateColumns="false">
                <Columns>
                    <asp:BoundField DataField="受付順位" HeaderText="受付順位" />
                    <asp:BoundField DataField="投票者番号" HeaderText="投票者番号" />
                    <asp:BoundField DataField="氏名" HeaderText="氏名" />
                    <asp:BoundField DataField="生年月日" HeaderText="生年月日" />
                    <asp:BoundField DataField="性別" HeaderText="性別" />
                    <asp:BoundField DataField="受付時間1" HeaderText="受付時間" />
                    <asp:BoundField DataField="住所1" HeaderText="住所" />
                    <asp:BoundField DataField="選挙名" HeaderText="選挙名" />
                    <asp:BoundField DataField="投票種別" HeaderText="投票種別" />
                    <asp:BoundField DataField="状態" HeaderText="状態" />
                </Columns>
            </asp:GridView>
        </asp:Panel>
        <asp:Panel ID="pnlResultList2" runat="server">
            <!-- The first eight columns follow the grdCol2 enum; election slots 2 to 8 follow. -->
            <asp:GridView ID="grdResultList2" runat="server" AutoGenerateColumns="false">
                <Columns>
                    <asp:BoundField DataField="投票者番号" HeaderText="投票者番号" />
                    <asp:BoundField DataField="氏名" HeaderText="氏名" />
                    <asp:BoundField DataField="生年月日" HeaderText="生年月日" />
                    <asp:BoundField DataField="性別" HeaderText="性別" />
                    <asp:BoundField DataField="住所1" HeaderText="住所" />
                    <asp:BoundField DataField="選挙名1" HeaderText="選挙名1" />
                    <asp:BoundField DataField="投票種別1" HeaderText="投票種別1" />
                    <asp:BoundField DataField="状態1" HeaderText="状態1" />
                    <asp:BoundField DataField="選挙名2" HeaderText="選挙名2" />
                    <asp:BoundField DataField="投票種別2" HeaderText="投票種別2" />
                    <asp:BoundField DataField="状態2" HeaderText="状態2" />
                    <asp:BoundField DataField="選挙名3" HeaderText="選挙名3" />
                    <asp:BoundField DataField="投票種別3" HeaderText="投票種別3" />
                    <asp:BoundField DataField="状態3" HeaderText="状態3" />
                    <asp:BoundField DataField="選挙名4" HeaderText="選挙名4" />
                    <asp:BoundField DataField="投票種別4" HeaderText="投票種別4" />
                    <asp:BoundField DataField="状態4" HeaderText="状態4" />
                    <asp:BoundField DataField="選挙名5" HeaderText="選挙名5" />
                    <asp:BoundField DataField="投票種別5" HeaderText="投票種別5" />
                    <asp:BoundField DataField="状態5" HeaderText="状態5" />
                    <asp:BoundField DataField="選挙名6" HeaderText="選挙名6" />
                    <asp:BoundField DataField="投票種別6" HeaderText="投票種別6" />
                    <asp:BoundField DataField="状態6" HeaderText="状態6" />
                    <asp:BoundField DataField="選挙名7" HeaderText="選挙名7" />
                    <asp:BoundField DataField="投票種別7" HeaderText="投票種別7" />
                    <asp:BoundField DataField="状態7" HeaderText="状態7" />
                    <asp:BoundField DataField="選挙名8" HeaderText="選挙名8" />
                    <asp:BoundField DataField="投票種別8" HeaderText="投票種別8" />
                    <asp:BoundField DataField="状態8" HeaderText="状態8" />
                </Columns>
            </asp:GridView>
        </asp:Panel>
    </form>
</body>
</html>
