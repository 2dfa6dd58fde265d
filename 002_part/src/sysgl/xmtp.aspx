<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_xmtp" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>投票项目管理</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>投票项目管理</h3>
        <asp:DataGrid ID="gd_tp" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" DataKeyField="id" OnPageIndexChanged="mypage" OnEditCommand="gd_edit" OnDeleteCommand="gd_dele">
            <Columns>
                <asp:BoundColumn DataField="id" HeaderText="编号" />
                <asp:BoundColumn DataField="xmname" HeaderText="投票项目" />
                <asp:BoundColumn DataField="xmsum" HeaderText="票数" />
                <asp:ButtonColumn CommandName="Edit" Text="编辑" />
                <asp:ButtonColumn CommandName="Delete" Text="删除" />
            </Columns>
        </asp:DataGrid>
        <table>
            <tr><td>投票项目：</td><td><asp:TextBox ID="TextBox1" runat="server" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="Button1" runat="server" Text="修改" /> <asp:Button ID="Button2" runat="server" Text="增加" /></td></tr>
        </table>
    </form>
</body>
</html>
