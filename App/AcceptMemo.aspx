<%@ Page Language="C#" AutoEventWireup="false" Inherits="AcceptMemo" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>申し送り｜当日投票システム</title>
    <link rel="stylesheet" href="Scripts/App.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/js-cookie/dist/js.cookie.min.js"></script>
    <script src="Scripts/App.js"></script>
    <style type="text/css">
        body { font-family: sans-serif; margin: 8px; }
        #divHeader { padding: 4px 8px; background-color: #f5c431; }
        #lblMemo { display: block; margin: 12px 0; padding: 8px; border: 1px solid #999; white-space: pre-wrap; }
        #btnBack { display: inline-block; min-width: 80px; padding: 4px 8px; text-align: center; border: 1px solid #555; border-radius: 4px; background-color: #eee; color: #000; text-decoration: none; }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <div id="divHeader">申し送り</div>
        <p><asp:Label ID="lblNameKanji" runat="server" /></p>
        <asp:Label ID="lblMemo" runat="server" />
        <a id="btnBack" href="Accept.aspx">戻る</a>
    </form>
</body>
</html>
