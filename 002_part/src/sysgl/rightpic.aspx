<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_rightpic" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>右栏图片管理</title>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <h3>右栏图片管理</h3>
        <table>
            <tr><td>图片组：</td><td>
                <asp:DropDownList ID="DropDownList1" runat="server" AutoPostBack="True">
                    <asp:ListItem>第一组</asp:ListItem>
                    <asp:ListItem>第二组</asp:ListItem>
                    <asp:ListItem>第三组</asp:ListItem>
                    <asp:ListItem>第四组</asp:ListItem>
                </asp:DropDownList>
            </td></tr>
            <tr><td>图片1（.jpg .bmp .gif）：</td><td><asp:TextBox ID="TextBox11" runat="server" /> <asp:FileUpload ID="UploadFile1" runat="server" /> <asp:Button ID="Buttona1" runat="server" Text="上传" /></td></tr>
            <tr><td>图片1 链接：</td><td><asp:TextBox ID="TextBoxa1" runat="server" /></td></tr>
            <tr><td>图片2（.jpg .bmp .gif）：</td><td><asp:TextBox ID="TextBox12" runat="server" /> <asp:FileUpload ID="UploadFile2" runat="server" /> <asp:Button ID="Buttona2" runat="server" Text="上传" /></td></tr>
            <tr><td>图片2 链接：</td><td><asp:TextBox ID="TextBoxa2" runat="server" /></td></tr>
            <tr><td>图片3（.jpg .bmp .gif）：</td><td><asp:TextBox ID="TextBox13" runat="server" /> <asp:FileUpload ID="UploadFile3" runat="server" /> <asp:Button ID="Buttona3" runat="server" Text="上传" /></td></tr>
            <tr><td>图片3 链接：</td><td><asp:TextBox ID="TextBoxa3" runat="server" /></td></tr>
            <tr><td>图片4（.jpg .bmp .gif）：</td><td><asp:TextBox ID="TextBox14" runat="server" /> <asp:FileUpload ID="UploadFile4" runat="server" /> <asp:Button ID="Buttona4" runat="server" Text="上传" /></td></tr>
            <tr><td>图片4 链接：</td><td><asp:TextBox ID="TextBoxa4" runat="server" /></td></tr>
            <tr><td>图片5（.jpg .bmp .gif）：</td><td><asp:TextBox ID="TextBox15" runat="server" /> <asp:FileUpload ID="UploadFile5" runat="server" /> <asp:Button ID="Buttona5" runat="server" Text="上传" /></td></tr>
            <tr><td>图片5 链接：</td><td><asp:TextBox ID="TextBoxa5" runat="server" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="Button0" runat="server" Text="保存" /></td></tr>
        </table>
    </form>
</body>
</html>
