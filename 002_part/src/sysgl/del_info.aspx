<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_del_info" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>信息管理</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>信息管理</h3>
        <asp:DataGrid ID="del_info" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" DataKeyField="ProductID" OnPageIndexChanged="mypage" OnEditCommand="gd_edit" OnDeleteCommand="gd_dele">
            <Columns>
                <asp:TemplateColumn HeaderText="选择">
                    <ItemTemplate>
                        <asp:CheckBox ID="chkdel" runat="server" />
                        <asp:Label ID="labela1" runat="server" Text='<%# Eval("ProductID") %>' />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="ProductName" HeaderText="标题" />
                <asp:BoundColumn DataField="ChangeDate" HeaderText="更新时间" />
                <asp:ButtonColumn CommandName="Edit" Text="编辑" />
                <asp:ButtonColumn CommandName="Delete" Text="删除" />
            </Columns>
        </asp:DataGrid>
        <table>
            <tr><td><asp:CheckBox ID="Chkall" runat="server" AutoPostBack="True" Text="全选" /> <asp:Button ID="Butaddall" runat="server" Text="删除所选" /></td></tr>
            <tr><td><asp:Label ID="Label4" runat="server" /> <asp:Label ID="Label5" runat="server" /></td></tr>
        </table>
    </form>
</body>
</html>
