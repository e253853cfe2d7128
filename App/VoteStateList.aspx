<%@ Page Language="C#" AutoEventWireup="false" Inherits="VoteStateList" ClientIDMode="Static" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>投票状況一覧｜当日投票システム</title>
    <link rel="stylesheet" href="Scripts/App.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/js-cookie/dist/js.cookie.min.js"></script>
    <script src="Scripts/App.js"></script>
    <style type="text/css">
        #ulTab, #ulList { list-style: none; margin: 0; padding: 0; }
        #ulTab li { display: inline-block; padding: 4px 16px; border: 1px solid #999; border-bottom: none; cursor: pointer; }
        #ulTab li.selected { background-color: #3875d7; color: #fff; }
        #ulList > li + li { display: none; }
        #TurnoutGV td, #TurnoutRateGV td { text-align: right; }
        #TurnoutGV td:first-child, #TurnoutRateGV td:first-child { text-align: left; }
        #TurnoutGV tbody tr:nth-child(3n) td, #TurnoutRateGV tbody tr:nth-child(3n) td { background-color: Yellow; }
    </style>
    <script>
        // Tabs: a click on liTab1/liTab2 shows liList1/liList2 and keeps the tab's id in
        // hdnDispList, whose tab the server clicks again after each postback.
        $(function () {
            $('#ulTab > li').on('click', function () {
                var n = $(this).index();
                $('#ulTab > li').removeClass('selected').eq(n).addClass('selected');
                $('#ulList > li').hide().eq(n).show();
                $('#hdnDispList').val(this.id);
            });
        });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <h1>投票状況一覧</h1>
        <p><asp:Label ID="LblNow" runat="server" /></p>
        <p>
            投票区 <asp:DropDownList ID="CmbPollsPlace" runat="server" />
            選挙 <asp:DropDownList ID="CmbElection" runat="server" />
        </p>
        <p>
            <asp:RadioButton ID="TimeRadioButton" runat="server" GroupName="CountMode" Text="時間帯別" Checked="true" />
            <asp:RadioButton ID="TotalRadioButton" runat="server" GroupName="CountMode" Text="累計" />
            <asp:LinkButton ID="CountButton" runat="server" Text="集計" />
            <asp:LinkButton ID="CloseButton" runat="server" Text="閉じる" />
        </p>
        <asp:HiddenField ID="hdnDispList" runat="server" Value="liTab1" />
        <ul id="ulTab" runat="server">
            <li id="liTab1" runat="server">投票者数</li>
            <li id="liTab2" runat="server">投票率</li>
        </ul>
        <ul id="ulList" runat="server">
            <li id="liList1" runat="server">
                <asp:GridView ID="TurnoutGV" runat="server" AutoGenerateColumns="false">
                    <Columns>
                        <asp:BoundField DataField="C0" />
                        <asp:BoundField DataField="C1" HeaderText="選挙人数" />
                        <asp:BoundField DataField="C2" HeaderText="投票者数" />
                        <asp:BoundField DataField="C3" />
                        <asp:BoundField DataField="C4" />
                        <asp:BoundField DataField="C5" />
                        <asp:BoundField DataField="C6" />
                        <asp:BoundField DataField="C7" />
                        <asp:BoundField DataField="C8" />
                        <asp:BoundField DataField="C9" />
                        <asp:BoundField DataField="C10" />
                        <asp:BoundField DataField="C11" />
                        <asp:BoundField DataField="C12" />
                        <asp:BoundField DataField="C13" />
                        <asp:BoundField DataField="C14" />
                        <asp:BoundField DataField="C15" />
                        <asp:BoundField DataField="C16" />
                        <asp:BoundField DataField="C17" />
                        <asp:BoundField DataField="C18" />
                        <asp:BoundField DataField="C19" />
                        <asp:BoundField DataField="C20" />
                        <asp:BoundField DataField="C21" />
                        <asp:BoundField DataField="C22" />
                        <asp:BoundField DataField="C23" />
                        <asp:BoundField DataField="C24" />
                        <asp:BoundField DataField="C25" />
                        <asp:BoundField DataField="C26" />
                    </Columns>
                </asp:GridView>
            </li>
            <li id="liList2" runat="server">
                <asp:GridView ID="TurnoutRateGV" runat="server" AutoGenerateColumns="false">
                    <Columns>
                        <asp:BoundField DataField="C0" />
                        <asp:BoundField DataField="C1" HeaderText="選挙人数" />
                        <asp:BoundField DataField="C2" HeaderText="投票率" />
                        <asp:BoundField DataField="C3" />
                        <asp:BoundField DataField="C4" />
                        <asp:BoundField DataField="C5" />
                        <asp:BoundField DataField="C6" />
                        <asp:BoundField DataField="C7" />
                        <asp:BoundField DataField="C8" />
                        <asp:BoundField DataField="C9" />
                        <asp:BoundField DataField="C10" />
                        <asp:BoundField DataField="C11" />
                        <asp:BoundField DataField="C12" />
                        <asp:BoundField DataField="C13" />
                        <asp:BoundField DataField="C14" />
                        <asp:BoundField DataField="C15" />
                        <asp:BoundField DataField="C16" />
                        <asp:BoundField DataField="C17" />
                        <asp:BoundField DataField="C18" />
                        <asp:BoundField DataField="C19" />
                        <asp:BoundField DataField="C20" />
                        <asp:BoundField DataField="C21" />
                        <asp:BoundField DataField="C22" />
                        <asp:BoundField DataField="C23" />
                        <asp:BoundField DataField="C24" />
                        <asp:BoundField DataField="C25" />
                        <asp:BoundField DataField="C26" />
                    </Columns>
                </asp:GridView>
            </li>
        </ul>
    </form>
</body>
</html>
