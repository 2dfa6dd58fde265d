<%@ Page Language="C#" AutoEventWireup="false" ValidateRequest="false" Inherits="sysgl_modiinfo" %>
<%@ Register Assembly="App" Namespace="FredCK.FCKeditorV2" TagPrefix="FCKeditorV2" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>修改信息</title>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <h3>修改信息</h3>
        <table>
            <tr><td>所属栏目：</td><td><asp:DropDownList ID="dList1" runat="server" /></td></tr>
            <tr><td>标题：</td><td><asp:TextBox ID="TextBox4" runat="server" /></td></tr>
            <tr><td>来源：</td><td><asp:TextBox ID="TextBox6" runat="server" /></td></tr>
            <tr><td>内容：</td><td><FCKeditorV2:FCKeditor ID="FCKeditor1" runat="server" /></td></tr>
            <tr><td>列表图片：</td><td><asp:TextBox ID="TextBox5" runat="server" /></td></tr>
            <tr><td>视频（.flv）：</td><td><asp:TextBox ID="TextBox11" runat="server" /> <asp:FileUpload ID="UploadFile1" runat="server" /> <asp:Button ID="Buttona1" runat="server" Text="插入视频" /></td></tr>
            <tr><td>标记：</td><td>
                <asp:CheckBox ID="CheckBox1" runat="server" Text="心语" />
                <asp:CheckBox ID="CheckBox2" runat="server" Text="新闻" />
                <asp:CheckBox ID="CheckBox3" runat="server" Text="广告" />
                <asp:CheckBox ID="CheckBox4" runat="server" Text="动态标题" />
            </td></tr>
            <tr><td colspan="2"><asp:Button ID="Button2" runat="server" Text="修改" /> <asp:Button ID="Button3" runat="server" Text="返回" /></td></tr>
        </table>
    </form>
</body>
</html>
