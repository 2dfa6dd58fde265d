Imports System
Imports System.Data.OleDb
Imports System.Web

Public Class sysgl_rightwav
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents TextBox11 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents UploadFile1 As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents Buttona1 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents TextBox12 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents UploadFile2 As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents Buttona2 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents TextBox13 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents UploadFile3 As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents Buttona3 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents TextBox14 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents UploadFile4 As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents Buttona4 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Button0 As Global.System.Web.UI.WebControls.Button
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Only a .flv upload is accepted for the first slot. It is saved in the uploadfile folder one
    ''' level above this page, and its relative path is placed in TextBox11. Nothing reaches the
    ''' database until Button0 is clicked.
    ''' </summary>
    Protected Sub Buttona1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Buttona1.Click

        Dim fileExt, filename, allowExt As String
        ' A zero length covers both no file chosen and an empty file, and both get the same
        ' failure alert.
        If UploadFile1.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Exit Sub
        Else
            Dim parts() As String
            ' Forward and back slashes are both treated as separators and only the last segment is
            ' kept, so a client that sends "C:\clips\a.flv" yields "a.flv".
            parts = Split(Replace(UploadFile1.PostedFile.FileName, "/", "\"), "\")
            filename = parts(parts.Length - 1)

            ' LCase makes the check case-insensitive: "Intro.FLV" gives ".flv" and is accepted. A
            ' name without an extension gives "" and is rejected, with an alert naming an empty
            ' type.
            fileExt = LCase(IO.Path.GetExtension(filename))
            allowExt = ".flv"
            If fileExt = allowExt Then
                ' The file goes to the physical folder from Server.MapPath(".."), while the text
                ' box keeps only the relative form "uploadfile\name" that Button0 stores.
                UploadFile1.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" + filename)
                TextBox11.Text = "uploadfile\" + filename
                TextBox11.Focus()
                Response.Write("<script>alert('文件上交保存成功！');</script>")
            Else
                Response.Write("<script>alert('" & fileExt & " 类型的文件不能提交！');</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same steps as Buttona1_Click, for UploadFile2 and TextBox12.
    ''' </summary>
    Protected Sub Buttona2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Buttona2.Click
        Dim fileExt, filename, allowExt As String
        If UploadFile2.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Exit Sub
        Else
            Dim parts() As String
            parts = Split(Replace(UploadFile2.PostedFile.FileName, "/", "\"), "\")
            filename = parts(parts.Length - 1)

            fileExt = LCase(IO.Path.GetExtension(filename))
            allowExt = ".flv"
            If fileExt = allowExt Then
                UploadFile2.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" + filename)
                TextBox12.Text = "uploadfile\" + filename
                TextBox12.Focus()
                Response.Write("<script>alert('文件上交保存成功！');</script>")
            Else
                Response.Write("<script>alert('" & fileExt & " 类型的文件不能提交！');</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same steps as Buttona1_Click, for UploadFile3 and TextBox13.
    ''' </summary>
    Protected Sub Buttona3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Buttona3.Click
        Dim fileExt, filename, allowExt As String
        If UploadFile3.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Exit Sub
        Else
            Dim parts() As String
            parts = Split(Replace(UploadFile3.PostedFile.FileName, "/", "\"), "\")
            filename = parts(parts.Length - 1)

            fileExt = LCase(IO.Path.GetExtension(filename))
            allowExt = ".flv"
            If fileExt = allowExt Then
                UploadFile3.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" + filename)
                TextBox13.Text = "uploadfile\" + filename
                TextBox13.Focus()
                Response.Write("<script>alert('文件上交保存成功！');</script>")
            Else
                Response.Write("<script>alert('" & fileExt & " 类型的文件不能提交！');</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same steps as Buttona1_Click, for UploadFile4 and TextBox14.
    ''' </summary>
    Protected Sub Buttona4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Buttona4.Click
        Dim fileExt, filename, allowExt As String
        If UploadFile4.PostedFile.ContentLength = 0 Then
            Response.Write("<script>alert('上交失败或上交文件不存在！');</script>")
            Exit Sub
        Else
            Dim parts() As String
            parts = Split(Replace(UploadFile4.PostedFile.FileName, "/", "\"), "\")
            filename = parts(parts.Length - 1)

            fileExt = LCase(IO.Path.GetExtension(filename))
            allowExt = ".flv"
            If fileExt = allowExt Then
                UploadFile4.PostedFile.SaveAs(Server.MapPath("..") & "\uploadfile\" + filename)
                TextBox14.Text = "uploadfile\" + filename
                TextBox14.Focus()
                Response.Write("<script>alert('文件上交保存成功！');</script>")
            Else
                Response.Write("<script>alert('" & fileExt & " 类型的文件不能提交！');</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' All four text boxes are written to baseinfo in one update. Because there is no WHERE clause,
    ''' every row of baseinfo receives the same four values. Whatever is in the boxes is saved,
    ''' whether it came from an upload or was typed by hand.
    ''' </summary>
    Protected Sub Button0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button0.Click
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If

        ' Each value has its single quotes doubled so it stays inside its SQL literal. An empty
        ' box stores an empty string, not NULL.
        opendb.Exec_Comm("update  baseinfo  set rightwav1='" & Replace(TextBox11.Text, "'", "''") & "',rightwav2='" & Replace(TextBox12.Text, "'", "''") & "',rightwav3='" & Replace(TextBox13.Text, "'", "''") & "',rightwav4='" & Replace(TextBox14.Text, "'", "''") & "'")

        opendb.endconn()
        Response.Write("<script>alert('保存完毕！');</script>")
    End Sub

    ''' <summary>
    ''' Each request passes these gates in order: outsn, a non-empty lguser cookie, a database open,
    ''' and a qxok check for the right-panel management right. Only a first visit then calls
    ''' showdata.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If outsn() = False Then
            Response.Write("请联系开发商：www.vendor.example")
            Response.End()
        End If
        Dim lguser As String = ""
        If Request.Cookies("lguser") IsNot Nothing Then
            lguser = HttpUtility.UrlDecode(Request.Cookies("lguser").Value)
        End If
        If lguser = "" Then
            Response.Redirect("../xy_login.aspx")
            Exit Sub
        End If
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            ' Ending a postback here means no upload or save handler runs after a failed open.
            If Page.IsPostBack Then
                Response.End()
            End If
            Exit Sub
        End If
        If qxok(HttpUtility.UrlDecode(Request.Cookies("lguser").Value), "右栏管理") = False Then
            opendb.endconn()
            Response.Write("<script>alert('权限不足！');</script>")
            ' Response.End stops processing, so a user without the right never reaches the click
            ' handlers.
            Response.End()
        Else
            opendb.endconn()
            ' Loading only on the first visit leaves postback values in the text boxes, so paths
            ' filled in by an upload survive until Button0 saves them.
            If Page.IsPostBack = False Then
                showdata()
            End If
        End If
    End Sub

    ''' <summary>
    ''' showdata opens its own connection and fills the four text boxes from the first row baseinfo
    ''' returns. The connection is closed in Finally even if the read fails.
    ''' </summary>
    Sub showdata()
        If opendb.Open("gwyks") = False Then
            Response.Write("<script>alert('网络忙，读库数据失败！');</script>")
            Exit Sub
        End If
        Dim sqlstring As String
        Dim cmd1 As OleDbCommand
        Dim odr As OleDbDataReader
        sqlstring = "select rightwav1,rightwav2,rightwav3,rightwav4 from baseinfo"
        cmd1 = New OleDbCommand(sqlstring, opendb.Conn)
        cmd1.CommandTimeout = 120
        Try
            odr = cmd1.ExecuteReader()
            ' The boxes are cleared before reading, so an empty table or a NULL column shows a
            ' blank box.
            TextBox11.Text = ""
            TextBox12.Text = ""
            TextBox13.Text = ""
            TextBox14.Text = ""
            ' Only the first row is used, and with no ORDER BY it is whichever row the provider
            ' returns first.
            If odr.Read() Then
                If IsDBNull(odr.Item("rightwav1")) = False Then
                    TextBox11.Text = odr.Item("rightwav1")
                End If
                If IsDBNull(odr.Item("rightwav2")) = False Then
                    TextBox12.Text = odr.Item("rightwav2")
                End If
                If IsDBNull(odr.Item("rightwav3")) = False Then
                    TextBox13.Text = odr.Item("rightwav3")
                End If
                If IsDBNull(odr.Item("rightwav4")) = False Then
                    TextBox14.Text = odr.Item("rightwav4")
                End If
            End If
        Finally
            ' If ExecuteReader throws, odr is still Nothing, and this check keeps Close from being
            ' called on it.
            If odr IsNot Nothing Then odr.Close()
            odr = Nothing
            cmd1.Dispose()
            cmd1 = Nothing
            opendb.endconn()
        End Try
    End Sub

End Class
