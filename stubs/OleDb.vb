' Stand-in for the Jet 4.0 provider of System.Data.OleDb, which Mono does not implement (its classes throw).
' It hands the work on to Mono.Data.Sqlite: the Data Source of a Jet connection string is the SQLite file,
' and an "Excel 8.0" workbook is read with ExcelDataReader into an in-memory database, one table a sheet,
' named as Jet names it ("Sheet1$"). Only the members that opendb and the pages call are here.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString As String = ""
        Friend Db As SqliteConnection
        Friend ReadOnly Readers As New List(Of OleDbDataReader)

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            Dim parts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each part As String In ConnectionString.Split(";"c)
                ' The string is split at every ";", even inside quotes, unlike the real OleDb
                ' parser, which keeps a quoted value such as 'Excel 8.0;HDR=Yes' whole. So
                ' Extended Properties must be given unquoted here to be read as Excel.
                If part.Contains("=") Then parts(Trim(Split(part, "=", 2)(0))) = Trim(Split(part, "=", 2)(1))
            Next
            Dim file As String = "", properties As String = ""
            parts.TryGetValue("Data Source", file)
            parts.TryGetValue("Extended Properties", properties)
            If If(file, "").StartsWith("|DataDirectory|") Then
                file = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("DataDirectory")), file.Substring(15))
            End If
            ' A missing file throws FileNotFoundException here, whereas the real Jet provider
            ' reports it as an OleDbException.
            If Not IO.File.Exists(file) Then Throw New FileNotFoundException("Could not find file '" & file & "'.")
            If If(properties, "").StartsWith("Excel", StringComparison.OrdinalIgnoreCase) Then
                Db = New SqliteConnection("Data Source=:memory:")
                Db.Open()
                LoadWorkbook(file)
            Else
                Db = New SqliteConnection("Data Source=" & file)
                Db.Open()
            End If
        End Sub

        ' Each sheet becomes a table: its first row names the columns (F1, F2, ... where a name is blank).
        Private Sub LoadWorkbook(ByVal file As String)
            Using stream As Stream = IO.File.OpenRead(file), book = ExcelDataReader.ExcelReaderFactory.CreateReader(stream)
                Do
                    Dim table As String = """" & book.Name & "$"""
                    Dim count As Integer = -1
                    Do While book.Read()
                        Dim cmd As SqliteCommand
                        ' The first row always names the columns, whatever HDR says in Extended
                        ' Properties. Jet with HDR=No instead keeps that row as data and names the
                        ' columns F1, F2 and so on.
                        If count < 0 Then
                            count = book.FieldCount
                            Dim names As New List(Of String)
                            For i As Integer = 0 To count - 1
                                Dim name As String = Convert.ToString(book.GetValue(i))
                                names.Add("""" & If(name = "", "F" & (i + 1), name.Replace("""", """""")) & """")
                            Next
                            cmd = New SqliteCommand("CREATE TABLE " & table & " (" & String.Join(",", names) & ")", Db)
                        Else
                            cmd = New SqliteCommand("INSERT INTO " & table & " VALUES (" & String.Join(",", Enumerable.Repeat("?", count)) & ")", Db)
                            For i As Integer = 0 To count - 1
                                cmd.Parameters.Add(New SqliteParameter With {.Value = If(book.GetValue(i), DBNull.Value)})
                            Next
                        End If
                        cmd.ExecuteNonQuery()
                        cmd.Dispose()
                    Loop
                Loop While book.NextResult()
            End Using
        End Sub

        ' As with Jet, closing the connection closes the readers still open on it.
        Public Sub Close()
            For Each reader As OleDbDataReader In Readers.ToArray()
                reader.Close()
            Next
            If Db IsNot Nothing Then Db.Dispose()
            Db = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Private ReadOnly CommandText As String
        Friend ReadOnly Connection As OleDbConnection
        Public Property CommandTimeout As Integer = 30
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ' OLE DB binds the ? placeholders by position, whatever name a value was added under.
        Friend Function ToSqlite() As SqliteCommand
            If Connection Is Nothing OrElse Connection.Db Is Nothing Then
                Throw New InvalidOperationException("The connection is not open.")
            End If
            Dim cmd As New SqliteCommand(CommandText, Connection.Db)
            cmd.CommandTimeout = CommandTimeout
            For Each value As Object In Parameters.Values
                cmd.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Dim cmd As SqliteCommand = ToSqlite()
            Return New OleDbDataReader(cmd, cmd.ExecuteReader(), Connection)
        End Function

        ' A command runs to its end within the call, so there is nothing left to cancel.
        Public Sub Cancel()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly Command As SqliteCommand
        Private ReadOnly Reader As SqliteDataReader
        Private ReadOnly Connection As OleDbConnection

        Friend Sub New(ByVal command As SqliteCommand, ByVal reader As SqliteDataReader, ByVal connection As OleDbConnection)
            Me.Command = command
            Me.Reader = reader
            Me.Connection = connection
            connection.Readers.Add(Me)
        End Sub

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Reader(name)
            End Get
        End Property

        Public Sub Close()
            Reader.Close()
            Command.Dispose()
            Connection.Readers.Remove(Me)
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Private ReadOnly SelectCommand As OleDbCommand
        Friend ReadOnly Adapter As New SqliteDataAdapter

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            Me.New(New OleDbCommand(selectCommandText, selectConnection))
        End Sub

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Adapter.SelectCommand = SelectCommand.ToSqlite()
            Return Adapter.Fill(dataSet, srcTable)
        End Function

        Public Function Update(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Adapter.SelectCommand = SelectCommand.ToSqlite()
            Return Adapter.Update(dataSet, srcTable)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Adapter.Dispose()
        End Sub
    End Class

    ' Lets the adapter's Update write the INSERT, UPDATE and DELETE of the changed rows.
    Public Class OleDbCommandBuilder
        Private ReadOnly Builder As SqliteCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            Builder = New SqliteCommandBuilder(adapter.Adapter)
        End Sub
    End Class

End Namespace
