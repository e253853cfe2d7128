<%@ Page Language="C#" AutoEventWireup="false" Inherits="SettingUserAccount" ClientIDMode="Static" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>アカウント設定｜当日投票システム</title>
    <link rel="stylesheet" href="Scripts/App.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/js-cookie/dist/js.cookie.min.js"></script>
    <script src="Scripts/App.js"></script>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePartialRendering="false" />
        <h1>アカウント設定</h1>
        <p><asp:Label ID="LblNow" runat="server" /></p>
        <fieldset>
            <legend>データ出力</legend>
            <asp:DropDownList ID="ddlOutput" runat="server">
                <asp:ListItem>ユーザー情報</asp:ListItem>
                <asp:ListItem>場所情報</asp:ListItem>
                <asp:ListItem>エリア情報</asp:ListItem>
            </asp:DropDownList>
            <asp:LinkButton ID="btnOutput1" runat="server" Text="出力" />
        </fieldset>
        <fieldset>
            <legend>データ取込</legend>
            <asp:FileUpload ID="fupCSV" runat="server" accept=".csv" />
            <input type="file" id="iptFile" runat="server" style="display:none" />
            <asp:LinkButton ID="btnInput" runat="server" Text="取込" />
        </fieldset>
        <p><asp:LinkButton ID="btnLogOut" runat="server" Text="ログアウト" /></p>
    </form>
</body>
</html>
