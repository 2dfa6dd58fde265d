<%@ Page Language="C#" AutoEventWireup="false" Inherits="xy_login" %>
<%@ Register Assembly="melnotix.AutoAuthCode" Namespace="melnotix.AutoAuthCode" TagPrefix="cc1" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>后台管理登录</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>后台管理登录</h3>
        <table>
            <tr><td>用户名：</td><td><asp:TextBox ID="TextBox1" runat="server" /></td></tr>
            <tr><td>密码：</td><td><asp:TextBox ID="TextBox2" runat="server" TextMode="Password" /></td></tr>
            <tr><td>验证码：</td><td><cc1:AuthCode ID="AuthCode1" runat="server" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="Button1" runat="server" Text="登录" /></td></tr>
        </table>
    </form>
</body>
</html>
