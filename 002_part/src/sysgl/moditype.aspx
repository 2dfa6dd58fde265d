<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_moditype" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>组别管理</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>组别管理</h3>
        <asp:DataGrid ID="gd_zbtype" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" DataKeyField="id" OnPageIndexChanged="mypage" OnEditCommand="gd_edit" OnDeleteCommand="gd_dele">
            <Columns>
                <asp:BoundColumn DataField="id" HeaderText="编号" />
                <asp:BoundColumn DataField="zbname" HeaderText="组别名称" />
                <asp:BoundColumn DataField="zbqx" HeaderText="组别权限" />
                <asp:ButtonColumn CommandName="Edit" Text="编辑" />
                <asp:ButtonColumn CommandName="Delete" Text="删除" />
            </Columns>
        </asp:DataGrid>
        <table>
            <tr><td>组别名称：</td><td><asp:TextBox ID="TextBox1" runat="server" /></td></tr>
            <tr><td>功能权限：</td><td>
                <asp:CheckBox ID="CheckBox1" runat="server" Text="导航管理" />
                <asp:CheckBox ID="CheckBox2" runat="server" Text="用户管理" />
                <asp:CheckBox ID="CheckBox3" runat="server" Text="友情链接" />
                <asp:CheckBox ID="CheckBox4" runat="server" Text="基本信息" />
                <asp:CheckBox ID="CheckBox5" runat="server" Text="投票管理" />
                <asp:CheckBox ID="CheckBox6" runat="server" Text="信息管理" />
                <asp:CheckBox ID="CheckBox7" runat="server" Text="组别管理" />
                <asp:CheckBox ID="CheckBox8" runat="server" Text="右栏管理" />
            </td></tr>
            <tr><td>栏目权限：</td><td><asp:Label ID="php" runat="server" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="Button1" runat="server" Text="修改" /> <asp:Button ID="Button2" runat="server" Text="增加" /></td></tr>
        </table>
    </form>
</body>
</html>
