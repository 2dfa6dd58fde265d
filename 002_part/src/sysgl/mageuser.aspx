<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_mageuser" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>用户管理</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>用户管理</h3>
        <asp:DataGrid ID="gd_SysAdmin" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" DataKeyField="id" OnPageIndexChanged="mypage" OnEditCommand="gd_edit" OnDeleteCommand="gd_dele">
            <Columns>
                <asp:BoundColumn DataField="id" HeaderText="编号" />
                <asp:BoundColumn DataField="AdminName" HeaderText="用户名" />
                <asp:BoundColumn DataField="bm" HeaderText="部门" />
                <asp:BoundColumn DataField="QuanXian" HeaderText="所属组别" />
                <asp:ButtonColumn CommandName="Edit" Text="编辑" />
                <asp:ButtonColumn CommandName="Delete" Text="删除" />
            </Columns>
        </asp:DataGrid>
        <table>
            <tr><td>用户名：</td><td><asp:TextBox ID="TextBox1" runat="server" /></td></tr>
            <tr><td>部门：</td><td><asp:TextBox ID="TextBox2" runat="server" /></td></tr>
            <tr><td>密码：</td><td><asp:TextBox ID="TextBox3" runat="server" /></td></tr>
            <tr><td>所属组别：</td><td><asp:Label ID="php" runat="server" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="Button1" runat="server" Text="修改" /> <asp:Button ID="Button2" runat="server" Text="增加" /></td></tr>
        </table>
    </form>
</body>
</html>
