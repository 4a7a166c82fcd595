' Stand-in for SQL Server, for this project's tests and runs: the SQLite store behind it.
' It runs the T-SQL that the DB library sends on SQLite, translating only the forms that
' library and its schema use (TOP n, GETDATE(), IDENTITY columns), and types each result
' column from the column's declared type in the schema.
Imports Microsoft.Data.Sqlite

''' <summary>One result of a statement: a result set (Columns/Rows) or a count of rows changed.</summary>
Class StatementResult
    Public Columns As List(Of Column) ' Nothing for a statement that returns no rows
    Public Rows As New List(Of Object())
    Public Count As Integer
End Class

''' <summary>A result column: its name and its SQL Server type (int, bigint, datetime, float, nvarchar).</summary>
Class Column
    Public Name As String
    Public SqlType As String
End Class

Class Store
    Private ReadOnly cn As SqliteConnection

    ''' <summary>Opens the SQLite file; a new file is first made from the T-SQL schema script.</summary>
    Sub New(dbFile As String, schemaFile As String)
        SQLitePCL.raw.SetProvider(New SQLitePCL.SQLite3Provider_e_sqlite3())
        Dim fresh As Boolean = Not File.Exists(dbFile)
        cn = New SqliteConnection("Data Source=" & dbFile)
        cn.Open()
        If Not fresh Then Return
        Try
            Run(File.ReadAllText(schemaFile), New Dictionary(Of String, Object))
        Catch
            cn.Close() : File.Delete(dbFile) ' no half-made database for the next start
            Throw
        End Try
    End Sub

    ''' <summary>Runs a batch, statement by statement, with the named parameters (e.g. "@Port").</summary>
    Function Run(batch As String, params As Dictionary(Of String, Object)) As List(Of StatementResult)
        Dim results As New List(Of StatementResult)
        SyncLock cn
            For Each stmt In Statements(batch)
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = Translate(stmt)
                    For Each p In params
                        cmd.Parameters.AddWithValue(p.Key, If(p.Value, DBNull.Value))
                    Next
                    Using r = cmd.ExecuteReader()
                        Dim res As New StatementResult
                        If r.FieldCount = 0 Then
                            res.Count = Math.Max(r.RecordsAffected, 0)
                        Else
                            res.Columns = New List(Of Column)
                            For i = 0 To r.FieldCount - 1
                                res.Columns.Add(New Column With {.Name = r.GetName(i), .SqlType = SqlTypeOf(DeclaredType(r, i))})
                            Next
                            While r.Read()
                                Dim row(r.FieldCount - 1) As Object
                                r.GetValues(row)
                                res.Rows.Add(row)
                            End While
                            res.Count = res.Rows.Count
                            For i = 0 To res.Columns.Count - 1
                                If res.Columns(i).SqlType Is Nothing Then res.Columns(i).SqlType = TypeOfValues(res.Rows, i)
                                For Each row In res.Rows
                                    row(i) = ToSqlValue(row(i), res.Columns(i).SqlType)
                                Next
                            Next
                        End If
                        results.Add(res)
                    End Using
                End Using
            Next
        End SyncLock
        Return results
    End Function

    ''' <summary>Splits a batch at the semicolons that stand outside quotes; drops -- comments.</summary>
    Private Shared Function Statements(batch As String) As List(Of String)
        Dim list As New List(Of String)
        Dim sb As New StringBuilder
        Dim quoted As Boolean
        Dim i = 0
        While i < batch.Length
            Dim c = batch(i)
            If c = "'"c Then quoted = Not quoted
            If Not quoted And c = "-"c AndAlso i + 1 < batch.Length AndAlso batch(i + 1) = "-"c Then
                i = batch.IndexOf(vbLf, i) ' a -- comment, to the end of its line
                If i < 0 Then Exit While
            ElseIf c = ";"c And Not quoted Then
                list.Add(sb.ToString()) : sb.Clear()
            Else
                sb.Append(c)
            End If
            i += 1
        End While
        list.Add(sb.ToString())
        Return list.FindAll(Function(s) s.Trim() <> "")
    End Function

    ''' <summary>The T-SQL forms the library uses, in SQLite's words.</summary>
    Shared Function Translate(stmt As String) As String
        Const opt As RegexOptions = RegexOptions.IgnoreCase
        ' GETDATE() is local time, written as Microsoft.Data.Sqlite writes a DateTime parameter.
        stmt = Regex.Replace(stmt, "\bgetdate\s*\(\s*\)", "strftime('%Y-%m-%d %H:%M:%f','now','localtime')", opt)
        ' An IDENTITY key becomes SQLite's own row id (declared INTEGER, read back as bigint).
        stmt = Regex.Replace(stmt, "\b(big)?int\s+identity\s*\(\s*\d+\s*,\s*\d+\s*\)", "INTEGER", opt)
        ' SELECT TOP n ... becomes SELECT ... LIMIT n.
        Dim m = Regex.Match(stmt, "^\s*select\s+top\s+(\d+)\s", opt)
        If m.Success Then stmt = "SELECT " & stmt.Substring(m.Length) & " LIMIT " & m.Groups(1).Value
        Return stmt
    End Function

    Private Shared Function DeclaredType(r As SqliteDataReader, i As Integer) As String
        Dim t = SQLitePCL.raw.sqlite3_column_decltype(r.Handle, i).utf8_to_string()
        If t Is Nothing Then Return Nothing
        Dim p = t.IndexOf("("c)
        Return If(p < 0, t, t.Substring(0, p)).Trim().ToLowerInvariant()
    End Function

    ''' <summary>SQL Server type of a column from its declared type; Nothing for an expression.</summary>
    Private Shared Function SqlTypeOf(decl As String) As String
        Select Case decl
            Case Nothing : Return Nothing
            Case "int", "smallint", "tinyint" : Return "int"
            Case "bigint", "integer" : Return "bigint"
            Case "datetime", "smalldatetime", "date" : Return "datetime"
            Case "float", "real" : Return "float"
            Case Else : Return "nvarchar"
        End Select
    End Function

    ''' <summary>Type of an expression column (e.g. COUNT) from its values: COUNT and sums are int.</summary>
    Private Shared Function TypeOfValues(rows As List(Of Object()), i As Integer) As String
        For Each row In rows
            If TypeOf row(i) Is Long Then Return If(Math.Abs(CLng(row(i))) <= Integer.MaxValue, "int", "bigint")
            If TypeOf row(i) Is Double Then Return "float"
            If TypeOf row(i) Is String Then Return "nvarchar"
        Next
        Return "int"
    End Function

    Private Shared Function ToSqlValue(v As Object, sqlType As String) As Object
        If v Is Nothing OrElse v Is DBNull.Value Then Return Nothing
        Select Case sqlType
            Case "int" : Return CInt(v)
            Case "bigint" : Return CLng(v)
            Case "float" : Return CDbl(v)
            Case "datetime" : Return DateTime.Parse(CStr(v), Globalization.CultureInfo.InvariantCulture)
            Case Else : Return If(TypeOf v Is Byte(), Encoding.UTF8.GetString(CType(v, Byte())), CStr(v))
        End Select
    End Function
End Class
