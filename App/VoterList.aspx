<%@ Page Language="C#" AutoEventWireup="false" Inherits="VoterList" ClientIDMode="Static" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>受付者一覧｜当日投票システム</title>
    <link rel="stylesheet" href="Scripts/App.css" />
    <script src="node_modules/jquery/dist/jquery.min.js"></script>
    <script src="node_modules/js-cookie/dist/js.cookie.min.js"></script>
    <script src="Scripts/App.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <h1>受付者一覧</h1>
        <p><asp:Label ID="LblNow" runat="server" /></p>
        <p>
            投票区
            <asp:TextBox ID="_txt_tok_0" runat="server" Width="60px" />
            <asp:Label ID="_lbl_tok_0" runat="server" />
            <asp:HiddenField ID="_hdn_tok_0" runat="server" />
        </p>
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <fieldset>
                    <legend>並び順</legend>
                    <asp:RadioButton ID="_optNarabi_0" runat="server" GroupName="optNarabi" AutoPostBack="true" Text="名簿順" />
                    <asp:RadioButton ID="_optNarabi_1" runat="server" GroupName="optNarabi" AutoPostBack="true" Text="受付順" />
                </fieldset>
                <fieldset>
                    <legend>名簿順</legend>
                    <p>
                        当日投票に加えて出力する状態：
                        <asp:CheckBox ID="Chk_fuzai_5" runat="server" Text="期日前" />
                        <asp:CheckBox ID="Chk_fuzai_0" runat="server" Text="不在者受理" />
                        <asp:CheckBox ID="Chk_fuzai_1" runat="server" Text="不在者交付" />
                        <asp:CheckBox ID="Chk_fuzai_2" runat="server" Text="返票" />
                        <asp:CheckBox ID="Chk_fuzai_3" runat="server" Text="交付無効" />
                        <asp:CheckBox ID="Chk_fuzai_4" runat="server" Text="受理無効" />
                    </p>
                    <p>
                        出力形式：
                        <asp:RadioButton ID="_optKeishiki_0" runat="server" GroupName="optKeishiki" Text="投票ごとに１行" />
                        <asp:RadioButton ID="_optKeishiki_1" runat="server" GroupName="optKeishiki" Text="選挙人ごとに１行（選挙別）" />
                    </p>
                </fieldset>
                <fieldset>
                    <legend>受付順</legend>
                    <p>
                        選挙 <asp:DropDownList ID="Cmb_Senkyo" runat="server" AutoPostBack="true" />
                        順序
                        <asp:DropDownList ID="Cmb_sort" runat="server">
                            <asp:ListItem Text="受付順位 昇順" />
                            <asp:ListItem Text="受付順位 降順" />
                        </asp:DropDownList>
                    </p>
                    <p>
                        受付区間：
                        <asp:RadioButton ID="_optTime_0" runat="server" GroupName="optTime" AutoPostBack="true" Text="時間指定" />
                        <asp:RadioButton ID="_optTime_1" runat="server" GroupName="optTime" AutoPostBack="true" Text="人数指定" />
                    </p>
                    <p>
                        <asp:TextBox ID="_i_junjo_0" runat="server" AutoPostBack="true" />
                        <asp:Label ID="_Label2_1" runat="server" Text="時" />
                        <asp:TextBox ID="_i_hun_0" runat="server" AutoPostBack="true" Width="40px" MaxLength="2" Text="00" />
                        <asp:Label ID="_Label2_2" runat="server" Text="分" />
                        ～
                        <asp:TextBox ID="_i_junjo_1" runat="server" AutoPostBack="true" />
                        <asp:Label ID="_Label2_0" runat="server" Text="時" />
                        <asp:TextBox ID="_i_hun_1" runat="server" AutoPostBack="true" Width="40px" MaxLength="2" Text="00" />
                        <asp:Label ID="_Label2_3" runat="server" Text="分まで" />
                    </p>
                </fieldset>
            </ContentTemplate>
        </asp:UpdatePanel>
        <p>
            <asp:LinkButton ID="btnResult" runat="server" Text="表示" />
            <asp:LinkButton ID="btnBack" runat="server" Text="戻る" />
        </p>
    </form>
</body>
</html>
