<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_nclass" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>子类别管理</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>子类别管理</h3>
        <table>
            <tr><td>所属类别：</td><td><asp:DropDownList ID="dlist1" runat="server" AutoPostBack="True" /></td></tr>
        </table>
        <asp:DataGrid ID="gd_nclass" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" DataKeyField="nclassid" OnPageIndexChanged="mypage" OnEditCommand="gd_edit" OnDeleteCommand="gd_dele">
            <Columns>
                <asp:BoundColumn DataField="nclassid" HeaderText="编号" />
                <asp:BoundColumn DataField="classname" HeaderText="子类名称" />
                <asp:BoundColumn DataField="nclassidorder" HeaderText="排序" />
                <asp:BoundColumn DataField="nweb" HeaderText="链接地址" />
                <asp:ButtonColumn CommandName="Edit" Text="编辑" />
                <asp:ButtonColumn CommandName="Delete" Text="删除" />
            </Columns>
        </asp:DataGrid>
        <asp:Label ID="Label6" runat="server" Text="该类别下还没有子类别。" Visible="False" />
        <table>
            <tr><td>子类名称：</td><td><asp:TextBox ID="TextBox1" runat="server" /></td></tr>
            <tr><td>排序：</td><td><asp:TextBox ID="TextBox2" runat="server" /></td></tr>
            <tr><td>链接地址（# 为本站子类页）：</td><td><asp:TextBox ID="TextBox3" runat="server" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="Button1" runat="server" Text="修改" /> <asp:Button ID="Button2" runat="server" Text="增加" /></td></tr>
        </table>
    </form>
</body>
</html>
