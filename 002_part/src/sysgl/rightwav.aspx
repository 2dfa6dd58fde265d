<%@ Page Language="C#" AutoEventWireup="false" Inherits="sysgl_rightwav" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>右栏视频管理</title>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <h3>右栏视频管理</h3>
        <table>
            <tr><td>视频1（.flv）：</td><td><asp:TextBox ID="TextBox11" runat="server" /> <asp:FileUpload ID="UploadFile1" runat="server" /> <asp:Button ID="Buttona1" runat="server" Text="上传" /></td></tr>
            <tr><td>视频2（.flv）：</td><td><asp:TextBox ID="TextBox12" runat="server" /> <asp:FileUpload ID="UploadFile2" runat="server" /> <asp:Button ID="Buttona2" runat="server" Text="上传" /></td></tr>
            <tr><td>视频3（.flv）：</td><td><asp:TextBox ID="TextBox13" runat="server" /> <asp:FileUpload ID="UploadFile3" runat="server" /> <asp:Button ID="Buttona3" runat="server" Text="上传" /></td></tr>
            <tr><td>视频4（.flv）：</td><td><asp:TextBox ID="TextBox14" runat="server" /> <asp:FileUpload ID="UploadFile4" runat="server" /> <asp:Button ID="Buttona4" runat="server" Text="上传" /></td></tr>
            <tr><td colspan="2"><asp:Button ID="Button0" runat="server" Text="保存" /></td></tr>
        </table>
    </form>
</body>
</html>
