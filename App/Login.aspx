<%@ Page Language="C#" AutoEventWireup="false" Inherits="Login" ClientIDMode="Static" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>ログイン｜当日投票システム</title>
    <link rel="stylesheet" href="Scripts/App.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/js-cookie/dist/js.cookie.min.js"></script>
    <script src="Scripts/App.js"></script>
</head>
<body>
    <audio id="audioInfo" preload="none"></audio>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <h1>当日投票システム</h1>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <asp:Label ID="lblLoading" runat="server" Text="読込中..." />
                <p>
                    <asp:Label ID="lblLoginID" runat="server" AssociatedControlID="txtLoginID" Text="ログインＩＤ" />
                    <asp:TextBox ID="txtLoginID" runat="server" MaxLength="20" />
                </p>
                <p>
                    <asp:Label ID="lblPassword" runat="server" AssociatedControlID="txtPassword" Text="パスワード" />
                    <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" MaxLength="20" />
                </p>
                <p>
                    <asp:LinkButton ID="btnLogin" runat="server" Text="ログイン" />
                    <asp:LinkButton ID="btnEnd" runat="server" Text="終了" OnClientClick="window.open('about:blank', '_self').close(); return false;" />
                </p>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
