<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActSum.WEB.ShowBudget1" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>預算執行</title>
</head>
<body>
    <form id="form1" runat="server">
        <table id="Table1" runat="server" border="1">
            <tr><th>項目</th><th>金額</th><th>%</th></tr>
            <tr><td>原預算</td><td><span id="Val_1" runat="server"></span></td><td></td></tr>
            <tr><td>補經費增加</td><td><span id="Val_2" runat="server"></span></td><td><span id="Per_2" runat="server"></span></td></tr>
            <tr><td>預算流入/流出</td><td><span id="Val_3" runat="server"></span></td><td><span id="Per_3" runat="server"></span></td></tr>
            <tr><td>勻支金額</td><td><span id="Val_15" runat="server"></span></td><td><span id="Per_15" runat="server"></span></td></tr>
            <tr><td>分配數 - 已分配預算</td><td><span id="Val_4" runat="server"></span></td><td><span id="Per_4" runat="server"></span></td></tr>
            <tr><td>實支數</td><td><span id="Val_5" runat="server"></span></td><td><span id="Per_5" runat="server"></span></td></tr>
            <tr><td>暫付數</td><td><span id="Val_6" runat="server"></span></td><td><span id="Per_6" runat="server"></span></td></tr>
            <tr><td>會簽未付數</td><td><span id="Val_7" runat="server"></span></td><td><span id="Per_7" runat="server"></span></td></tr>
            <tr><td>動支數</td><td><span id="Val_8" runat="server"></span></td><td><span id="Per_8" runat="server"></span></td></tr>
            <tr><td>實支進度</td><td><span id="Val_9" runat="server"></span></td><td><span id="Per_9" runat="server"></span></td></tr>
            <tr><td>可動支數</td><td><span id="Val_10" runat="server"></span></td><td><span id="Per_10" runat="server"></span></td></tr>
            <tr><td>決標未執行數</td><td><span id="Val_11" runat="server"></span></td><td><span id="Per_11" runat="server"></span></td></tr>
            <tr><td>標餘款</td><td><span id="Val_12" runat="server"></span></td><td><span id="Per_12" runat="server"></span></td></tr>
            <tr><td>繳回款</td><td><span id="Val_13" runat="server"></span></td><td><span id="Per_13" runat="server"></span></td></tr>
        </table>
        <input id="Submit1" type="submit" value="查詢" runat="server" />
        <table>
            <tr><td>預算單位</td><td><asp:DropDownList ID="DDLBgtDep" runat="server" /></td></tr>
            <tr><td>統計日</td><td><asp:TextBox ID="TBEDate" runat="server" /></td></tr>
            <tr><td>付出單位</td><td><asp:DropDownList ID="DDLWorkDep" runat="server" /></td></tr>
            <tr><td>科目來源</td><td><asp:DropDownList ID="DDLBgtSource" runat="server" /></td></tr>
            <tr><td>計畫名稱</td><td><asp:DropDownList ID="DDLPlanName" runat="server" AutoPostBack="true" /></td></tr>
            <tr><td>事務名稱</td><td><asp:DropDownList ID="DDLBizName" runat="server" /></td></tr>
            <tr><td>用途別</td><td><asp:DropDownList ID="DDLAccKind" runat="server" /></td></tr>
            <tr><td>用途科目</td><td><asp:DropDownList ID="DDLOulName" runat="server" /></td></tr>
            <tr><td>有經費科目</td><td><input id="CBBgt" type="checkbox" runat="server" /></td></tr>
            <tr><td>會簽</td><td><asp:DropDownList ID="DDLVisa" runat="server">
                <asp:ListItem Value="">全部</asp:ListItem><asp:ListItem Value="0">會簽中</asp:ListItem><asp:ListItem Value="1">已會簽</asp:ListItem>
            </asp:DropDownList></td></tr>
            <tr><td>支付</td><td><asp:DropDownList ID="DDLPay" runat="server">
                <asp:ListItem Value="">全部</asp:ListItem><asp:ListItem Value="0">支付中</asp:ListItem><asp:ListItem Value="1">已支付</asp:ListItem>
            </asp:DropDownList></td></tr>
            <tr><td></td><td><input id="CB" type="checkbox" runat="server" /></td></tr>
            <tr><td>組別</td><td><asp:DropDownList ID="DDLTeamName" runat="server" /></td></tr>
        </table>
    </form>
</body>
</html>
