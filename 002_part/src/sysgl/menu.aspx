<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_menu" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>生成导航菜单</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>生成导航菜单</h3>
        <table>
            <tr><td>按当前的类别与子类别重新生成网站的导航菜单：</td></tr>
            <tr><td><asp:Button ID="Button1" runat="server" Text="生成菜单" /></td></tr>
        </table>
    </form>
</body>
</html>
