<%@ Page Language="C#" AutoEventWireup="false" Inherits="SettingArea" ClientIDMode="Static" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>エリア設定｜当日投票システム</title>
    <link rel="stylesheet" href="Scripts/App.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/js-cookie/dist/js.cookie.min.js"></script>
    <script src="Scripts/App.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <h1>エリア設定</h1>
    </form>
</body>
</html>
