<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_modiuser" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>修改密码</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>修改密码</h3>
        <table>
            <tr><td>旧密码：</td><td><asp:TextBox ID="TextBox1" runat="server" TextMode="Password" /></td></tr>
            <tr><td>新密码：</td><td><asp:TextBox ID="TextBox2" runat="server" TextMode="Password" /></td></tr>
            <tr><td>再次输入新密码：</td><td><asp:TextBox ID="TextBox3" runat="server" TextMode="Password" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="Button1" runat="server" Text="修改" /></td></tr>
        </table>
    </form>
</body>
</html>
