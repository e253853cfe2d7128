<%@ Page Language="C#" AutoEventWireup="false" Inherits="AcceptSelectList" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>選挙人選択｜当日投票システム</title>
    <link rel="stylesheet" href="Scripts/App.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/js-cookie/dist/js.cookie.min.js"></script>
    <script src="Scripts/App.js"></script>
    <style type="text/css">
        body { font-family: sans-serif; margin: 8px; }
        #divHeader { padding: 4px 8px; background-color: #f5c431; }
        #pnlResultHead { display: none; }
        #pnlResultList { max-height: 520px; overflow: auto; margin-top: 8px; }
        .grid { border-collapse: collapse; }
        .grid th, .grid td { border: 1px solid #999; padding: 2px 6px; white-space: nowrap; }
        .grid tr[onclick] { cursor: pointer; }
        #divButtons { padding-top: 12px; }
        #divButtons a { display: inline-block; min-width: 80px; margin: 2px; padding: 4px 8px; text-align: center; border: 1px solid #555; border-radius: 4px; background-color: #eee; color: #000; text-decoration: none; }
        #divButtons a[disabled] { color: #999; }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <div id="divHeader">
            選挙人選択 <asp:Label ID="LblNow" runat="server" />
        </div>
        <p>該当する選挙人が複数います。行を選んで「選択」を押してください。</p>

        <!-- 列の順は AcceptSelectList.aspx.vb の grdCol（10列）。grdVoterHead は見出し用で同じ列を持つ -->
        <asp:Panel ID="pnlResultHead" runat="server">
            <asp:GridView ID="grdVoterHead" runat="server" AutoGenerateColumns="false" CssClass="grid">
                <Columns>
                    <asp:BoundField DataField="No" HeaderText="No" />
                    <asp:BoundField DataField="名簿区分" HeaderText="名簿区分" />
                    <asp:BoundField DataField="選挙人属性" HeaderText="選挙人属性" />
                    <asp:BoundField DataField="名簿番号" HeaderText="名簿番号" />
                    <asp:BoundField DataField="漢字氏名" HeaderText="氏名" />
                    <asp:BoundField DataField="生年月日" HeaderText="生年月日" />
                    <asp:BoundField DataField="性別" HeaderText="性別" />
                    <asp:BoundField DataField="現住所" HeaderText="現住所" />
                    <asp:BoundField DataField="個人番号" HeaderText="個人番号" />
                    <asp:BoundField DataField="執行日" HeaderText="執行日" />
                </Columns>
            </asp:GridView>
        </asp:Panel>

        <asp:Panel ID="pnlResultList" runat="server">
            <asp:GridView ID="grdVoter" runat="server" AutoGenerateColumns="false" CssClass="grid">
                <Columns>
                    <asp:BoundField DataField="No" HeaderText="No" />
                    <asp:BoundField DataField="名簿区分" HeaderText="名簿区分" />
                    <asp:BoundField DataField="選挙人属性" HeaderText="選挙人属性" />
                    <asp:BoundField DataField="名簿番号" HeaderText="名簿番号" />
                    <asp:BoundField DataField="漢字氏名" HeaderText="氏名" />
                    <asp:BoundField DataField="生年月日" HeaderText="生年月日" />
                    <asp:BoundField DataField="性別" HeaderText="性別" />
                    <asp:BoundField DataField="現住所" HeaderText="現住所" />
                    <asp:BoundField DataField="個人番号" HeaderText="個人番号" />
                    <asp:BoundField DataField="執行日" HeaderText="執行日" />
                </Columns>
            </asp:GridView>
        </asp:Panel>

        <div id="divButtons">
            <asp:LinkButton ID="btnSelect" runat="server" Text="選択" />
            <asp:LinkButton ID="btnCancel" runat="server" Text="キャンセル" />
        </div>
    </form>
</body>
</html>
