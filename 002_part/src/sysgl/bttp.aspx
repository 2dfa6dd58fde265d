<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_bttp" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>投票设置</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>投票设置</h3>
        <table>
            <tr><td>投票标题：</td><td><asp:TextBox ID="TextBox1" runat="server" /></td></tr>
            <tr><td>可选项数：</td><td>
                <asp:RadioButton ID="RadioButton1" runat="server" GroupName="xmsum" Text="单选（选 1 项）" />
                <asp:RadioButton ID="RadioButton2" runat="server" GroupName="xmsum" Text="多选（最多 2 项）" />
                <asp:RadioButton ID="RadioButton3" runat="server" GroupName="xmsum" Text="多选（最多 3 项）" />
            </td></tr>
            <tr><td colspan="2"><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
        </table>
    </form>
</body>
</html>
