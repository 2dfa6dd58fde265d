<%@ Page Language="C#" AutoEventWireup="false" Inherits="anclass" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>导航类别管理</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>导航类别管理</h3>
        <asp:DataGrid ID="gd_anclass" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" DataKeyField="anclassid" OnPageIndexChanged="mypage" OnEditCommand="gd_edit" OnDeleteCommand="gd_dele">
            <Columns>
                <asp:BoundColumn DataField="anclassid" HeaderText="编号" />
                <asp:BoundColumn DataField="classname" HeaderText="类别名称" />
                <asp:BoundColumn DataField="anclassidorder" HeaderText="排序" />
                <asp:BoundColumn DataField="anweb" HeaderText="链接地址" />
                <asp:BoundColumn DataField="showorder" HeaderText="首页显示顺序" />
                <asp:ButtonColumn CommandName="Edit" Text="编辑" />
                <asp:ButtonColumn CommandName="Delete" Text="删除" />
            </Columns>
        </asp:DataGrid>
        <table>
            <tr><td>类别名称：</td><td><asp:TextBox ID="TextBox1" runat="server" /></td></tr>
            <tr><td>排序：</td><td><asp:TextBox ID="TextBox2" runat="server" /></td></tr>
            <tr><td>链接地址（# 为本站类别页）：</td><td><asp:TextBox ID="TextBox3" runat="server" /></td></tr>
            <tr><td>首页显示顺序：</td><td><asp:TextBox ID="TextBox4" runat="server" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="Button1" runat="server" Text="修改" /> <asp:Button ID="Button2" runat="server" Text="增加" /></td></tr>
        </table>
    </form>
</body>
</html>
