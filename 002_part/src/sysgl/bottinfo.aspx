<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="sysgl_bottinfo" %>
<%@ Register Assembly="App" Namespace="FredCK.FCKeditorV2" TagPrefix="FCKeditorV2" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>基本信息修改</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3><%= title1 %></h3>
        <table>
            <tr><td><FCKeditorV2:FCKeditor ID="FCKeditor1" runat="server" /></td></tr>
            <tr><td><asp:Button ID="Button1" runat="server" Text="保存" /></td></tr>
        </table>
    </form>
</body>
</html>
