Imports Microsoft.VisualBasic
Imports System.data
Imports system.data.OleDb
Imports System.Data.SqlClient
Imports System.Configuration
''' <summary>
''' Provides shared data-access helpers for a web application built around one Jet OLE DB connection
''' per thread. Open builds Conn from the configured database path, and every query, reader and
''' update method runs on that Conn, so Open must succeed first. GetDS and updateDS close Conn
''' through endconn when they succeed, so another Open is needed before the next call that uses it.
''' The reader-based lookups and Exec_Comm leave Conn open. getexcelds uses its own connection to a
''' workbook, and the remaining functions handle a registration check, permission lookups, text and
''' date formatting, input filtering, and loading site settings into the shared infox array.
''' </summary>
Public Class opendb
    Public Shared bottinfo As String
    Public Shared okschoolname As String
    ' Each request's thread has its own connection, so one request's Open or endconn leaves another's alone.
    <ThreadStatic()> Public Shared Conn As OleDbConnection
    ''' <summary>
    ''' Holds 58 settings (indexes 0 to 57), which outbottinfo fills. Unlike Conn, this array is
    ''' shared by every thread. A null column leaves whatever value an earlier call stored in that
    ''' slot.
    ''' </summary>
    Public Shared infox(57) As String
    ''' <summary>
    ''' Builds a Jet connection string from the trimmed data_name2 app setting and opens it into
    ''' this thread's Conn. Any exception, such as a missing setting or file, gives False, and Conn
    ''' may then hold a connection that was never opened.
    ''' </summary>
    Public Shared Function Open(ByVal p_DataBase As String) As Boolean
        '建立打开数据库连接设置默认值
        Try

            Dim strConn As String
            Dim data_name2 As String = ""

            data_name2 = Trim(ConfigurationManager.AppSettings("data_name2"))

            strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & data_name2
            Conn = New OleDbConnection
            Conn.ConnectionString = strConn
            Conn.Open()
            Open = True
        Catch
            Open = False
        End Try

    End Function
    ' 制作DataSet...
    Public Shared Function GetDS(ByVal strSql As String, ByVal mytable As String) As DataSet
        ' Fills a new DataSet table named mytable from strSql, with a 120-second timeout. On
        ' success Conn is closed and cleared, so a later call on this thread needs Open again. On
        ' failure the result is Nothing and Conn is left open.
        Dim strDS As New DataSet
        Dim MyCommand As New OleDbCommand(strSql, Conn)
        MyCommand.CommandTimeout = 120
        Dim sdad As New OleDbDataAdapter(MyCommand)
        Try
            sdad.Fill(strDS, mytable)
            MyCommand.Cancel()
            MyCommand.Dispose()
            sdad.Dispose()
            Call endconn()
            GetDS = strDS
        Catch
            GetDS = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Opens a separate connection to the workbook file excelname with the Excel 8.0 driver,
    ''' leaving the shared Conn untouched. strSql selects from a sheet or range, and any failure
    ''' disposes that connection and returns Nothing.
    ''' </summary>
    Public Shared Function getexcelds(ByVal strSql As String, ByVal mytable As String, ByVal excelname As String) As DataSet
        Dim strConn As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & excelname & ";Extended Properties=Excel 8.0;"
        Dim conn As New OleDbConnection(strConn)
        Dim myadapter As New OleDbDataAdapter(strSql, conn)
        Dim ds As New DataSet
        Try
            conn.Open()
            myadapter.Fill(ds, mytable)
            conn.Close()
            conn.Dispose()
            myadapter.Dispose()
            getexcelds = ds
        Catch
            conn.Dispose()
            getexcelds = Nothing
        End Try
    End Function

    ' 更新DataSet
    Public Shared Function updateDS(ByVal ds As DataSet, ByVal strSql As String, ByVal mytable As String) As Boolean
        ' The command builder is attached to the adapter before Update, so it can generate insert,
        ' update and delete commands from the select in strSql. That select must come from one
        ' table and include its key. Rows of ds.Tables(mytable) are then written according to
        ' their RowState. Success closes Conn just as GetDS does, while failure returns False and
        ' leaves Conn open.
        Dim MyCommand As New OleDbCommand(strSql, Conn)
        Dim sdad As New OleDbDataAdapter(MyCommand)
        Dim custCB As OleDbCommandBuilder

        custCB = New OleDbCommandBuilder(sdad)
        Try
            sdad.Update(ds, mytable)
            MyCommand.Cancel()
            MyCommand.Dispose()
            sdad.Dispose()
            Call endconn()
            updateDS = True
        Catch
            updateDS = False
        End Try
    End Function

    ' 执行sql命令
    Public Shared Function Exec_Comm(ByVal strSql As String) As Boolean
        ' Runs a statement that returns no rows. Any error, including a Conn that is closed or
        ' Nothing, becomes False. Conn stays open afterwards, so several calls can follow one
        ' Open.
        Dim MyCommand As New OleDbCommand(strSql, Conn)
        MyCommand.CommandTimeout = 120
        Try
            MyCommand.ExecuteNonQuery()
            MyCommand.Cancel()
            MyCommand.Dispose()
            Exec_Comm = True
        Catch
            Exec_Comm = False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when strSql yields at least one row.
    ''' </summary>
    Public Shared Function findrs(ByVal strSql As String) As Boolean
        Dim MyCommand As New OleDbCommand(strSql, Conn)
        MyCommand.CommandTimeout = 120
        Dim rs As OleDbDataReader
        ' ExecuteReader runs before the Try, so a failed query or a closed Conn raises to the
        ' caller instead of returning False. Only a failing Read is turned into False.
        rs = MyCommand.ExecuteReader()
        Try
            If rs.Read() Then
                findrs = True
            Else
                findrs = False

            End If
        Catch
            findrs = False
        Finally
            rs.Close()
            MyCommand.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Returns the schoolname2 setting unchanged, or Nothing when the key is absent.
    ''' </summary>
    Public Shared Function outscholl() As String
        outscholl = ConfigurationManager.AppSettings("schoolname2")
    End Function

    ''' <summary>
    ''' Recomputes a digit string from schoolname2 and compares it with regsn2. An empty or missing
    ''' school name gives False without any computation.
    ''' </summary>
    Public Shared Function outsn() As Boolean
        Dim data_schoolname As String = ConfigurationManager.AppSettings("schoolname2")
        Dim data_regsn As String = ConfigurationManager.AppSettings("regsn2")
        Dim mysn As String
        If Trim(data_schoolname) = "" Then
            outsn = False
            Exit Function
        End If
        Dim tempstr As String
        Dim tempstr1 As String = ""
        Dim tempstr2 As String = ""
        Dim i As Integer
        ' Odd positions append Asc\3+5 to tempstr2 and even positions append Asc\2+3 to tempstr1,
        ' both in decimal. For example, "AB" gives tempstr2 "26" (65\3+5) and tempstr1 "36"
        ' (66\2+3).
        For i = 1 To Len(data_schoolname)
            If i Mod 2 = 0 Then
                tempstr1 = tempstr1 & System.Math.Abs(Asc(Mid(data_schoolname, i, 1)) \ 2 + 3)
            Else
                tempstr2 = tempstr2 & System.Math.Abs(Asc(Mid(data_schoolname, i, 1)) \ 3 + 5)
            End If
        Next i
        mysn = ""
        ' The two strings are interleaved digit by digit: a tempstr1 digit plus 2, then a tempstr2
        ' digit plus 5. The longer string's leftover digits are copied unchanged. Sums can have
        ' two digits, so "AB" becomes 5, 7, 8, 11, giving "57811".
        If Len(tempstr1) > Len(tempstr2) Then
            For i = 1 To Len(tempstr1)
                If i > Len(tempstr2) Then
                    mysn = mysn & Mid(tempstr1, i, 1)
                Else
                    mysn = mysn & (Val(Mid(tempstr1, i, 1)) + 2).ToString
                    mysn = mysn & (Val(Mid(tempstr2, i, 1)) + 5).ToString
                End If
            Next
        Else
            For i = 1 To Len(tempstr2)
                If i > Len(tempstr1) Then
                    mysn = mysn & Mid(tempstr2, i, 1)
                Else
                    mysn = mysn & (Val(Mid(tempstr1, i, 1)) + 2).ToString
                    mysn = mysn & (Val(Mid(tempstr2, i, 1)) + 5).ToString
                End If
            Next
        End If
        data_schoolname = mysn
        If data_regsn = data_schoolname Then
            outsn = True
        Else
            outsn = False
        End If
    End Function


    ''' <summary>
    ''' On Error Resume Next lets this run when Conn is already closed or Nothing, so callers need
    ''' not check its state first.
    ''' </summary>
    Public Shared Sub endconn()
        On Error Resume Next
        Conn.Close()
        Conn = Nothing
    End Sub
    ''' <summary>
    ''' Multiplies the numeric value by 53168, then moves the last two digits to the front and the
    ''' first two to the end. For example, "1" gives 53168, which becomes "68" &amp; "1" &amp; "53"
    ''' = "68153". The product needs at least four characters; "0" or non-numeric text gives 0,
    ''' which makes the Mid length negative and raises an error.
    ''' </summary>
    Public Shared Function md6(ByVal temp As String) As String
        If temp <> "" Then
            temp = Val(temp) * 53168
            temp = Right(temp, 2) & Mid(temp, 3, Len(temp) - 4) & Left(temp, 2)
        End If
        md6 = temp
    End Function
    ''' <summary>
    ''' Reads only the first row of baseinfo and returns its bottinfo column, or "" when the column
    ''' is null or the table is empty. The other columns are copied into infox as a side effect.
    ''' </summary>
    Public Shared Function outbottinfo() As String
        Dim sql_str As String = "select * from baseinfo"
        Dim sql_obj As New OleDbCommand(sql_str, Conn)
        sql_obj.CommandTimeout = 120
        Dim irs As OleDbDataReader = sql_obj.ExecuteReader

        Try
            outbottinfo = ""
            If irs.Read() Then
                If IsDBNull(irs.Item("bottinfo")) = False Then outbottinfo = irs.Item("bottinfo")
                ' Slot 0 holds bottlink, slots 1 to 5 the single text fields, slots 6 to 45 the
                ' eight five-column rightpic groups, 46 to 49 rightwav, 50 to 53 the banners, and
                ' 54 to 57 the menus. Code reading infox depends on this numbering.
                If IsDBNull(irs.Item("xzjy")) = False Then infox(1) = irs.Item("xzjy")
                If IsDBNull(irs.Item("left1")) = False Then infox(2) = irs.Item("left1")
                If IsDBNull(irs.Item("ztzl")) = False Then infox(3) = irs.Item("ztzl")
                If IsDBNull(irs.Item("onlinetel")) = False Then infox(4) = irs.Item("onlinetel")

                If IsDBNull(irs.Item("toplink")) = False Then infox(5) = irs.Item("toplink")
                If IsDBNull(irs.Item("bottlink")) = False Then infox(0) = irs.Item("bottlink")


                If IsDBNull(irs.Item("rightpic11")) = False Then infox(6) = irs.Item("rightpic11")
                If IsDBNull(irs.Item("rightpic12")) = False Then infox(7) = irs.Item("rightpic12")
                If IsDBNull(irs.Item("rightpic13")) = False Then infox(8) = irs.Item("rightpic13")
                If IsDBNull(irs.Item("rightpic14")) = False Then infox(9) = irs.Item("rightpic14")
                If IsDBNull(irs.Item("rightpic15")) = False Then infox(10) = irs.Item("rightpic15")

                If IsDBNull(irs.Item("rightpica1")) = False Then infox(11) = irs.Item("rightpica1")
                If IsDBNull(irs.Item("rightpica2")) = False Then infox(12) = irs.Item("rightpica2")
                If IsDBNull(irs.Item("rightpica3")) = False Then infox(13) = irs.Item("rightpica3")
                If IsDBNull(irs.Item("rightpica4")) = False Then infox(14) = irs.Item("rightpica4")
                If IsDBNull(irs.Item("rightpica5")) = False Then infox(15) = irs.Item("rightpica5")

                If IsDBNull(irs.Item("rightpic21")) = False Then infox(16) = irs.Item("rightpic21")
                If IsDBNull(irs.Item("rightpic22")) = False Then infox(17) = irs.Item("rightpic22")
                If IsDBNull(irs.Item("rightpic23")) = False Then infox(18) = irs.Item("rightpic23")
                If IsDBNull(irs.Item("rightpic24")) = False Then infox(19) = irs.Item("rightpic24")
                If IsDBNull(irs.Item("rightpic25")) = False Then infox(20) = irs.Item("rightpic25")

                If IsDBNull(irs.Item("rightpicb1")) = False Then infox(21) = irs.Item("rightpicb1")
                If IsDBNull(irs.Item("rightpicb2")) = False Then infox(22) = irs.Item("rightpicb2")
                If IsDBNull(irs.Item("rightpicb3")) = False Then infox(23) = irs.Item("rightpicb3")
                If IsDBNull(irs.Item("rightpicb4")) = False Then infox(24) = irs.Item("rightpicb4")
                If IsDBNull(irs.Item("rightpicb5")) = False Then infox(25) = irs.Item("rightpicb5")

                If IsDBNull(irs.Item("rightpic31")) = False Then infox(26) = irs.Item("rightpic31")
                If IsDBNull(irs.Item("rightpic32")) = False Then infox(27) = irs.Item("rightpic32")
                If IsDBNull(irs.Item("rightpic33")) = False Then infox(28) = irs.Item("rightpic33")
                If IsDBNull(irs.Item("rightpic34")) = False Then infox(29) = irs.Item("rightpic34")
                If IsDBNull(irs.Item("rightpic35")) = False Then infox(30) = irs.Item("rightpic35")

                If IsDBNull(irs.Item("rightpicc1")) = False Then infox(31) = irs.Item("rightpicc1")
                If IsDBNull(irs.Item("rightpicc2")) = False Then infox(32) = irs.Item("rightpicc2")
                If IsDBNull(irs.Item("rightpicc3")) = False Then infox(33) = irs.Item("rightpicc3")
                If IsDBNull(irs.Item("rightpicc4")) = False Then infox(34) = irs.Item("rightpicc4")
                If IsDBNull(irs.Item("rightpicc5")) = False Then infox(35) = irs.Item("rightpicc5")

                If IsDBNull(irs.Item("rightpic41")) = False Then infox(36) = irs.Item("rightpic41")
                If IsDBNull(irs.Item("rightpic42")) = False Then infox(37) = irs.Item("rightpic42")
                If IsDBNull(irs.Item("rightpic43")) = False Then infox(38) = irs.Item("rightpic43")
                If IsDBNull(irs.Item("rightpic44")) = False Then infox(39) = irs.Item("rightpic44")
                If IsDBNull(irs.Item("rightpic45")) = False Then infox(40) = irs.Item("rightpic45")

                If IsDBNull(irs.Item("rightpicd1")) = False Then infox(41) = irs.Item("rightpicd1")
                If IsDBNull(irs.Item("rightpicd2")) = False Then infox(42) = irs.Item("rightpicd2")
                If IsDBNull(irs.Item("rightpicd3")) = False Then infox(43) = irs.Item("rightpicd3")
                If IsDBNull(irs.Item("rightpicd4")) = False Then infox(44) = irs.Item("rightpicd4")
                If IsDBNull(irs.Item("rightpicd5")) = False Then infox(45) = irs.Item("rightpicd5")


                If IsDBNull(irs.Item("rightwav1")) = False Then infox(46) = irs.Item("rightwav1")
                If IsDBNull(irs.Item("rightwav2")) = False Then infox(47) = irs.Item("rightwav2")
                If IsDBNull(irs.Item("rightwav3")) = False Then infox(48) = irs.Item("rightwav3")
                If IsDBNull(irs.Item("rightwav4")) = False Then infox(49) = irs.Item("rightwav4")

                If IsDBNull(irs.Item("banner1")) = False Then infox(50) = irs.Item("banner1")
                If IsDBNull(irs.Item("banner2")) = False Then infox(51) = irs.Item("banner2")
                If IsDBNull(irs.Item("banner3")) = False Then infox(52) = irs.Item("banner3")
                If IsDBNull(irs.Item("bannertop")) = False Then infox(53) = irs.Item("bannertop")


                If IsDBNull(irs.Item("menu1")) = False Then infox(54) = irs.Item("menu1")
                If IsDBNull(irs.Item("menu2")) = False Then infox(55) = irs.Item("menu2")
                If IsDBNull(irs.Item("menu3")) = False Then infox(56) = irs.Item("menu3")
                If IsDBNull(irs.Item("menudh")) = False Then infox(57) = irs.Item("menudh")


            End If
        Finally
            ' The reader is closed even when a column is missing and Item throws. Conn itself
            ' stays open for the caller.
            irs.Close()
            irs = Nothing
            sql_obj.Dispose()
            sql_obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Formats the date as zero-padded month and day, dropping the year. For example, 3 July gives
    ''' "07.03".
    ''' </summary>
    Public Shared Function dateok(ByVal temp As Date) As String
        Dim onemymonth As String = Month(temp)
        Dim onemyday As String = Day(temp)
        If Len(onemymonth) < 2 Then
            onemymonth = "0" & onemymonth
        End If
        If Len(onemyday) < 2 Then
            onemyday = "0" & onemyday
        End If
        dateok = onemymonth & "." & onemyday
    End Function
    ''' <summary>
    ''' Cuts text longer than i characters to its first i characters plus "...". For example,
    ''' ("abcdef", 3) gives "abc...". Because i is a Byte, the limit is at most 255.
    ''' </summary>
    Public Shared Function mid_str(ByVal temp As String, ByVal i As Byte) As String
        If Len(temp) > i Then
            mid_str = Left(temp, i) & "..."
        Else
            mid_str = temp
        End If
    End Function

    ''' <summary>
    ''' Lowercases and trims the text, then deletes each listed word and symbol in turn. The result
    ''' is always lowercase with no spaces, quotes or listed punctuation.
    ''' </summary>
    Public Shared Function cutsql(ByVal temp As String) As String
        If temp <> "" Then
            temp = LCase(Trim(temp))
            ' Words are removed even inside longer words, and in this order. For example,
            ' "Anderson" loses "and" and becomes "erson". Each removal can also join the pieces
            ' around it into new text that later replacements then see.
            temp = Replace(temp, "and", "")
            temp = Replace(temp, "or", "")
            temp = Replace(temp, "not", "")
            temp = Replace(temp, "exec", "")
            temp = Replace(temp, "insert", "")
            temp = Replace(temp, "select", "")
            temp = Replace(temp, "delete", "")
            temp = Replace(temp, "update", "")
            temp = Replace(temp, "count", "")
            temp = Replace(temp, "*", "")
            temp = Replace(temp, "chr", "")
            temp = Replace(temp, "mid", "")
            temp = Replace(temp, "master", "")
            temp = Replace(temp, "truncate", "")
            temp = Replace(temp, "char", "")
            temp = Replace(temp, "declare", "")
            temp = Replace(temp, "join", "")
            temp = Replace(temp, " ", "")
            temp = Replace(temp, "'", "")
            temp = Replace(temp, "&", "")
            temp = Replace(temp, "%20", "")
            temp = Replace(temp, "--", "")
            temp = Replace(temp, "==", "")
            temp = Replace(temp, "<", "")
            temp = Replace(temp, ">", "")
            temp = Replace(temp, "%", "")
            temp = Replace(temp, "+", "")
            temp = Replace(temp, "-", "")
            temp = Replace(temp, "=", "")
            temp = Replace(temp, ",", "")
        End If
        cutsql = temp
    End Function
    ''' <summary>
    ''' Looks up the admin's role name in SysAdmin, then asks outqx for that role's permission list.
    ''' The result is 1 when temp appears in the list and 0 when the admin, the role or the match is
    ''' missing. A null userid is sent as "".
    ''' </summary>
    Public Shared Function qxok(ByVal userid As String, ByVal temp As String) As Integer
        Dim sql_str As String = "select QuanXian  from SysAdmin where AdminName=?"
        Dim sql_obj As New OleDbCommand(sql_str, Conn)
        sql_obj.Parameters.AddWithValue("?", If(userid, ""))
        sql_obj.CommandTimeout = 120
        Dim irs As OleDbDataReader = sql_obj.ExecuteReader

        Try
            If irs.Read() Then
                If IsDBNull(irs.Item("QuanXian")) = False Then
                    Dim qxstr As String = outqx(irs.Item("QuanXian"))
                    ' The list is prefixed with a comma and searched case-insensitively for
                    ' ",temp,", so each entry, including the last, needs a trailing comma. For
                    ' example, "3,5," matches "5", but "3,5" does not.
                    If InStr("," & qxstr, "," & temp & ",", CompareMethod.Text) > 0 Then
                        qxok = 1
                    Else
                        qxok = 0
                    End If
                Else
                    qxok = 0
                End If
            Else
                qxok = 0
            End If
        Finally
            irs.Close()
            irs = Nothing
            sql_obj.Dispose()
            sql_obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the zbqx permission list for a role name from zbtype. When no row matches or the
    ''' value is null, the result is "1".
    ''' </summary>
    Public Shared Function outqx(ByVal temp As String) As String
        Dim sql_str As String = "select zbqx  from zbtype  where zbname=?"
        Dim sql_obj As New OleDbCommand(sql_str, Conn)
        sql_obj.Parameters.AddWithValue("?", If(temp, ""))
        sql_obj.CommandTimeout = 120
        Dim irs As OleDbDataReader = sql_obj.ExecuteReader

        Try
            If irs.Read() Then
                If IsDBNull(irs.Item("zbqx")) = False Then
                    outqx = irs.Item("zbqx")
                Else
                    outqx = "1"
                End If
            Else
                outqx = "1"
            End If
        Finally
            irs.Close()
            irs = Nothing
            sql_obj.Dispose()
            sql_obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Turns apostrophes into "&amp;#34;" and commas into "&amp;#44;" so the text can be embedded
    ''' without those characters.
    ''' </summary>
    Public Shared Function repdyh(ByVal temp As String) As String
        If temp <> "" Then
            temp = Replace(temp, "'", "&#34;")
            temp = Replace(temp, ",", "&#44;")
        End If
        repdyh = temp
    End Function

    ''' <summary>
    ''' Reverses repdyh. The round trip restores the original only when that text did not already
    ''' contain "&amp;#34;" or "&amp;#44;", because those sequences also become an apostrophe or a
    ''' comma.
    ''' </summary>
    Public Shared Function repdyh2(ByVal temp As String) As String
        If temp <> "" Then
            temp = Replace(temp, "&#34;", "'")
            temp = Replace(temp, "&#44;", ",")
        End If
        repdyh2 = temp
    End Function


    ''' <summary>
    ''' XORs each character code with a key stream from the Visual Basic random generator. Empty
    ''' input returns "1" instead of an empty string.
    ''' </summary>
    Public Shared Function EDcode(ByVal CharString As String, ByVal Key As Integer) As String
        Dim i As Long
        Dim CurrCode As Integer
        Dim CurrChar As String
        Dim KeyChar As Integer
        EDcode = ""
        If Len(CharString) = 0 Then
            EDcode = "1"
            Exit Function
        End If
        Const Max As Integer = 256
        Const maxi As Integer = 127
        ' Calling Rnd with a negative argument reseeds the generator from that value, so the same
        ' Key always reproduces the same key stream.
        Rnd(0 - Key)
        For i = 1 To Len(CharString)
            CurrChar = Mid(CharString, i, 1)
            CurrCode = Asc(CurrChar)
            ' The And with 127 keeps each key byte between 0 and 127, so only the low seven bits
            ' of each code change. Running the output through EDcode again with the same Key
            ' restores the input for characters whose codes survive Chr and Asc.
            KeyChar = Int(Rnd() * Max) And maxi
            CurrCode = CurrCode Xor KeyChar
            CurrChar = Chr(CurrCode)
            EDcode = EDcode & CurrChar
        Next
    End Function


End Class
