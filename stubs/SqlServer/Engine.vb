' Stand-in for Microsoft SQL Server: one session on one database (a SQLite file). It runs T-SQL
' batches through Translator, keeps the session's transaction and open symmetric keys, and holds
' the SQL functions and the date collation that the translated statements call.
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports Mono.Data.Sqlite

''' <summary>A server error, sent to the client as a TDS ERROR token (class 16 unless told).</summary>
Public Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer, Severity As Byte
    Public Sub New(ByVal number As Integer, ByVal message As String, Optional ByVal severity As Byte = 16)
        MyBase.New(message)
        Me.Number = number : Me.Severity = severity
    End Sub
End Class

''' <summary>What one statement gives back: rows (names, types, values), a row count or a transaction change.</summary>
Public Class Result
    Public Names As New List(Of String), Types As New List(Of String), Rows As New List(Of Object())
    Public IsQuery As Boolean
    Public Count As Integer = -1      ' rows selected or affected; -1 when none is reported
    Public Command As Integer         ' TDS current command: &HC1 select, &HC3 insert, &HC4 delete, &HC5 update
    Public TranChange As Byte         ' ENVCHANGE type: 8 begin, 9 commit, 10 rollback
End Class

Public Class Session
    <ThreadStatic> Public Shared Current As Session
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public ReadOnly Conn As SqliteConnection
    Public TranCount As Integer
    Public TranId As Long = Environment.TickCount
    Private ReadOnly Keys As New Dictionary(Of String, Object())(StringComparer.OrdinalIgnoreCase)   ' name -> {kind K/C, guid, key, certificate}
    Private ReadOnly OpenKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Const Views As String =
        "CREATE TEMP VIEW _is_tables AS SELECT '{db}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name COLLATE NOCASE AS TABLE_NAME, (CASE type WHEN 'table' THEN 'BASE TABLE' ELSE 'VIEW' END) COLLATE NOCASE AS TABLE_TYPE FROM main.sqlite_master WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite!_%' ESCAPE '!' AND name NOT LIKE '!_%' ESCAPE '!';" &
        "CREATE TEMP VIEW _is_columns AS SELECT t.TABLE_CATALOG, t.TABLE_SCHEMA, t.TABLE_NAME, c.name COLLATE NOCASE AS COLUMN_NAME, c.cid + 1 AS ORDINAL_POSITION, c.dflt_value AS COLUMN_DEFAULT, (CASE WHEN c.""notnull"" THEN 'NO' ELSE 'YES' END) AS IS_NULLABLE, _ts_type(c.type) COLLATE NOCASE AS DATA_TYPE, _ts_len(c.type) AS CHARACTER_MAXIMUM_LENGTH FROM _is_tables t JOIN pragma_table_xinfo(t.TABLE_NAME) c;" &
        "CREATE TEMP VIEW _is_key_column_usage AS SELECT '{db}' AS CONSTRAINT_CATALOG, 'dbo' AS CONSTRAINT_SCHEMA, CONSTRAINT_NAME, '{db}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, ORDINAL_POSITION FROM main._is_keys;" &
        "CREATE TEMP VIEW _is_constraint_column_usage AS SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, CONSTRAINT_CATALOG, CONSTRAINT_SCHEMA, CONSTRAINT_NAME FROM _is_key_column_usage;" &
        "CREATE TEMP VIEW _is_table_constraints AS SELECT DISTINCT '{db}' AS CONSTRAINT_CATALOG, 'dbo' AS CONSTRAINT_SCHEMA, CONSTRAINT_NAME, '{db}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, TABLE_NAME, CONSTRAINT_TYPE FROM main._is_keys;" &
        "CREATE TEMP VIEW _is_constraint_table_usage AS SELECT DISTINCT '{db}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, TABLE_NAME, '{db}' AS CONSTRAINT_CATALOG, 'dbo' AS CONSTRAINT_SCHEMA, CONSTRAINT_NAME FROM main._is_keys;" &
        "CREATE TEMP VIEW _is_referential_constraints AS SELECT DISTINCT '{db}' AS CONSTRAINT_CATALOG, 'dbo' AS CONSTRAINT_SCHEMA, k.CONSTRAINT_NAME, '{db}' AS UNIQUE_CONSTRAINT_CATALOG, 'dbo' AS UNIQUE_CONSTRAINT_SCHEMA, (SELECT p.CONSTRAINT_NAME FROM main._is_keys p WHERE p.TABLE_NAME = k.REF_TABLE AND p.CONSTRAINT_TYPE = 'PRIMARY KEY') AS UNIQUE_CONSTRAINT_NAME, 'SIMPLE' AS MATCH_OPTION, 'NO ACTION' AS UPDATE_RULE, 'NO ACTION' AS DELETE_RULE FROM main._is_keys k WHERE k.CONSTRAINT_TYPE = 'FOREIGN KEY'"

    Shared Sub New()
        For Each t As Type In GetType(Session).Assembly.GetTypes()
            If t.IsSubclassOf(GetType(SqliteFunction)) AndAlso Not t.IsAbstract Then SqliteFunction.RegisterFunction(t)
        Next
    End Sub

    ''' <summary>Opens (creating when missing) the SQLite file of a database.</summary>
    Public Sub New(ByVal path As String, ByVal database As String)
        Conn = New SqliteConnection("Data Source=" & path & ";Journal Mode=WAL")
        Conn.Open()
        Exec("PRAGMA foreign_keys = ON; PRAGMA busy_timeout = 20000; PRAGMA synchronous = NORMAL")
        Exec("CREATE TABLE IF NOT EXISTS _is_keys (CONSTRAINT_NAME TEXT COLLATE NOCASE, CONSTRAINT_TYPE TEXT COLLATE NOCASE, TABLE_NAME TEXT COLLATE NOCASE, COLUMN_NAME TEXT COLLATE NOCASE, ORDINAL_POSITION INT, REF_TABLE TEXT COLLATE NOCASE, REF_COLUMN TEXT COLLATE NOCASE);" &
             "CREATE TABLE IF NOT EXISTS _is_ident (tbl TEXT PRIMARY KEY COLLATE NOCASE, last INTEGER);" &
             "CREATE TABLE IF NOT EXISTS _sys_keys (name TEXT PRIMARY KEY COLLATE NOCASE, kind TEXT, guid BLOB, keydata BLOB, cert TEXT)")
        Exec(Views.Replace("{db}", database.Replace("'", "''")))
        LoadKeys()
    End Sub

    ''' <summary>Runs a batch; each statement adds its Result. A failing statement ends the batch with a SqlError.</summary>
    Public Sub Execute(ByVal sql As String, ByVal prms As Dictionary(Of String, Object), ByVal res As List(Of Result))
        Current = Me
        For Each st As List(Of String) In SplitStatements(Tokenize(sql))
            res.Add(Run(st, prms))
        Next
    End Sub

    Private Function Run(ByVal t As List(Of String), ByVal prms As Dictionary(Of String, Object)) As Result
        Dim w As New List(Of String)     ' the statement's words, dbo. dropped
        For Each x As String In Words(t)
            If x = "." AndAlso w.Count > 0 AndAlso w(w.Count - 1).ToUpperInvariant() = "DBO" Then w.RemoveAt(w.Count - 1) Else w.Add(x)
        Next
        Dim uw As List(Of String) = w.Select(Function(x) x.ToUpperInvariant()).ToList()
        Dim k As Integer
        Select Case uw(0)
            Case "OPEN" ' OPEN SYMMETRIC KEY k DECRYPTION BY CERTIFICATE c
                LoadKeys()
                Dim key As Object() = Nothing
                If uw.Count < 4 OrElse Not Keys.TryGetValue(w(3), key) OrElse CStr(key(0)) <> "K" Then
                    Throw New SqlError(15151, "Cannot find the symmetric key '" & If(uw.Count > 3, w(3), "") & "', because it does not exist or you do not have permission.")
                End If
                k = uw.IndexOf("CERTIFICATE")
                ' SQL Server decrypts the symmetric key with the certificate's private key. This
                ' stub only checks that the named certificate matches, ignoring case, the
                ' certificate name saved with the key.
                If k < 0 OrElse k + 1 >= w.Count OrElse Not String.Equals(CStr(key(3)), w(k + 1), StringComparison.OrdinalIgnoreCase) Then
                    Throw New SqlError(15466, "An error occurred during decryption.")
                End If
                OpenKeys.Add(w(3))
            Case "CLOSE" ' CLOSE SYMMETRIC KEY k | CLOSE ALL SYMMETRIC KEYS
                If uw.Contains("ALL") Then OpenKeys.Clear() Else If uw.Count > 3 Then OpenKeys.Remove(w(3))
            Case "BEGIN"
                Return BeginTran()
            Case "COMMIT", "ROLLBACK"
                Return EndTran(uw(0) = "COMMIT")
            ' SQL Server acts on these statements: SET changes session options, USE switches the
            ' database and PRINT sends a message to the client. This stub ignores all three and
            ' returns an empty Result, so the session keeps its one database and its options.
            Case "SET", "USE", "PRINT"
            Case "CREATE"
                Select Case uw(1)
                    ' CREATE MASTER KEY does nothing here. SQL Server creates a database master
                    ' key.
                    Case "MASTER"
                    Case "CERTIFICATE"
                        ' SQL Server generates a certificate with a key pair. This stub only
                        ' records the name, with no key data, under kind C.
                        AddKey(w(2), "C", Nothing, Nothing, Nothing)
                    Case "SYMMETRIC" ' CREATE SYMMETRIC KEY k WITH ALGORITHM = AES_256 ENCRYPTION BY CERTIFICATE c
                        k = uw.IndexOf("CERTIFICATE")
                        LoadKeys()
                        If k < 0 OrElse k + 1 >= w.Count OrElse Not Keys.ContainsKey(w(k + 1)) Then
                            Throw New SqlError(15151, "Cannot find the certificate '" & If(k > 0 AndAlso k + 1 < w.Count, w(k + 1), "") & "', because it does not exist or you do not have permission.")
                        End If
                        ' The key is always 32 random bytes, whatever ALGORITHM the statement
                        ' names. SQL Server builds a key for the algorithm given, such as
                        ' TRIPLE_DES or AES_128.
                        Dim kb(31) As Byte
                        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
                            rng.GetBytes(kb)
                        End Using
                        AddKey(w(3), "K", Guid.NewGuid().ToByteArray(), kb, w(k + 1))
                    Case "TABLE"
                        Exec("SAVEPOINT _ct")
                        Try
                            For Each s As String In CreateTable(t)
                                Exec(s)
                            Next
                        Catch
                            Exec("ROLLBACK TO _ct; RELEASE _ct")
                            Throw
                        End Try
                        Exec("RELEASE _ct")
                    Case Else
                        Return Query(Translate(t), prms, "CREATE")
                End Select
            Case "ALTER" ' ALTER TABLE t ADD [CONSTRAINT n] DEFAULT (v) FOR c | NOCHECK CONSTRAINT ALL | WITH CHECK CHECK CONSTRAINT ALL
                Dim d As Integer = t.FindIndex(Function(x) U(x) = "DEFAULT"), f As Integer = t.FindLastIndex(Function(x) U(x) = "FOR")
                If uw.Count > 3 AndAlso uw(1) = "TABLE" AndAlso uw(3) = "ADD" AndAlso d > 0 AndAlso f > d Then
                    AddDefault(w(2), w(w.Count - 1), t.GetRange(d + 1, f - d - 1))
                ElseIf uw.Count > 3 AndAlso uw(1) = "TABLE" AndAlso uw(3) = "NOCHECK" Then
                    Exec("PRAGMA defer_foreign_keys = ON")   ' foreign keys checked at the end of the transaction or by CHECK below
                ElseIf uw.Count > 4 AndAlso uw(1) = "TABLE" AndAlso uw(uw.Count - 3) = "CHECK" AndAlso uw(uw.Count - 2) = "CONSTRAINT" Then
                    Dim parent As Object = Scalar("SELECT parent FROM pragma_foreign_key_check")   ' every table, as NOCHECK defers them all
                    If parent IsNot Nothing Then Throw New SqlError(547, "The ALTER TABLE statement conflicted with a FOREIGN KEY constraint. The conflict occurred in table ""dbo." & CStr(parent) & """.")
                Else
                    Return Query(Translate(t), prms, "ALTER")
                End If
            Case "DROP"
                Dim r As Result = Query(Translate(t), prms, "DROP")
                If uw(1) = "TABLE" Then Exec("DELETE FROM _is_keys WHERE TABLE_NAME = " & Lit(w(w.Count - 1)) & "; DELETE FROM _is_ident WHERE tbl = " & Lit(w(w.Count - 1)))
                Return r
            Case "TRUNCATE"
                ' SQL Server's TRUNCATE TABLE resets the table's identity seed. This stub runs a
                ' plain DELETE, and the table's row in _is_ident stays as it was.
                Return Query("DELETE FROM """ & w(w.Count - 1) & """", Nothing, "TRUNCATE")
            Case Else
                Return Query(Translate(t), prms, uw(0))
        End Select
        Return New Result()
    End Function

    ''' <summary>Runs one SQLite statement; rows are read whole and typed for TDS.</summary>
    Private Function Query(ByVal sql As String, ByVal prms As Dictionary(Of String, Object), ByVal kind As String) As Result
        Dim res As New Result
        Try
            Using cmd As New SqliteCommand(sql, Conn)
                If prms IsNot Nothing Then
                    For Each kv As KeyValuePair(Of String, Object) In prms
                        cmd.Parameters.Add(New SqliteParameter(kv.Key, kv.Value))
                    Next
                End If
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    Dim n As Integer = r.FieldCount
                    If n = 0 Then
                        Dim c As Integer = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, kind)
                        If c >= 0 Then res.Command = &HC3 + c : res.Count = r.RecordsAffected
                        Return res
                    End If
                    res.IsQuery = True : res.Command = &HC1
                    Dim decl(n - 1) As String
                    For i As Integer = 0 To n - 1
                        res.Names.Add(r.GetName(i))
                        decl(i) = If(r.GetDataTypeName(i), "").ToLowerInvariant()
                    Next
                    While r.Read()
                        Dim row(n - 1) As Object
                        For i As Integer = 0 To n - 1
                            Try
                                row(i) = r.GetValue(i)
                            Catch
                                Try
                                    row(i) = r.GetString(i)
                                Catch
                                    row(i) = DBNull.Value
                                End Try
                            End Try
                        Next
                        res.Rows.Add(row)
                    End While
                    For i As Integer = 0 To n - 1
                        Dim ty As String = ColType(decl(i), res.Rows, i)
                        res.Types.Add(ty)
                        For Each row As Object() In res.Rows
                            row(i) = Cell(row(i), ty)
                        Next
                    Next
                    res.Count = res.Rows.Count
                End Using
            End Using
        Catch ex As SqliteException
            ' Every SQLite failure is reported as error 50000 with SQLite's own wording. SQL
            ' Server gives each error its own number, such as 547 for a foreign key conflict or
            ' 2627 for a duplicate key.
            Throw New SqlError(50000, Clean(ex.Message))
        End Try
        Return res
    End Function

    ''' <summary>The TDS type of a result column: from the declared type of a table column, else from its values.</summary>
    Private Shared Function ColType(ByVal decl As String, ByVal rows As List(Of Object()), ByVal i As Integer) As String
        Dim vals As List(Of Object) = rows.Select(Function(r) r(i)).Where(Function(v) v IsNot Nothing AndAlso Not IsDBNull(v)).ToList()
        Dim isInt As Func(Of Object, Boolean) = Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte
        Dim fits As Boolean = vals.All(Function(v) Not isInt(v) OrElse (CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue))
        Select Case TypeBase(decl)
            Case "int", "integer", "smallint", "tinyint" : Return If(fits, "int", "bigint")
            Case "bigint" : Return "bigint"
            ' Money, decimal and numeric columns are sent as float. SQL Server sends them as exact
            ' decimal or money types, so digits beyond a double's precision can differ.
            Case "float", "real", "double", "money", "smallmoney", "decimal", "numeric" : Return "float"
            ' SQL Server sends date and datetime2 as their own types. Here all four arrive at the
            ' client as datetime.
            Case "datetime", "date", "smalldatetime", "datetime2" : Return "datetime"
            Case "bit", "boolean" : Return "bit"
            Case "image", "varbinary", "binary", "blob" : Return "binary"
            Case ""
                If vals.Count = 0 Then Return "text"
                If vals.All(isInt) Then Return If(fits, "int", "bigint")
                If vals.All(Function(v) isInt(v) OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal) Then Return "float"
                If vals.All(Function(v) TypeOf v Is Byte()) Then Return "binary"
                If vals.All(Function(v) TypeOf v Is DateTime) Then Return "datetime"
                If vals.All(Function(v) TypeOf v Is Boolean) Then Return "bit"
        End Select
        Return "text"
    End Function

    ''' <summary>A value as the .NET type its TDS column type sends; DBNull when it does not convert.</summary>
    Private Shared Function Cell(ByVal v As Object, ByVal ty As String) As Object
        If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
        Try
            Select Case ty
                Case "int" : Return Convert.ToInt32(v, Inv)
                Case "bigint" : Return Convert.ToInt64(v, Inv)
                Case "float" : Return Convert.ToDouble(v, Inv)
                Case "bit" : Return If(TypeOf v Is String, CStr(v) = "1" OrElse CStr(v).ToLowerInvariant() = "true", Convert.ToBoolean(v, Inv))
                Case "datetime" : Return If(TypeOf v Is DateTime, v, If(ParseDate(Convert.ToString(v, Inv)), DBNull.Value))
                Case "binary" : Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(Convert.ToString(v, Inv)))
            End Select
            If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(CType(v, Byte()))
            If TypeOf v Is DateTime Then Return CDate(v).ToString(DateFormat, Inv)
            Return Convert.ToString(v, Inv)
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            Return DBNull.Value
        End Try
    End Function

    ''' <summary>A client parameter value as SQLite binds it (dates as sortable text, bits as 0/1).</summary>
    Public Shared Function Param(ByVal v As Object) As Object
        If TypeOf v Is DateTime Then Return CDate(v).ToString(DateFormat, Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
        If TypeOf v Is Decimal Then Return CDbl(v)
        Return v
    End Function

    Public Shared Function ParseDate(ByVal s As String) As Object
        Dim d As DateTime
        If s.Trim() = "" Then Return New DateTime(1900, 1, 1)
        If DateTime.TryParseExact(s, {DateFormat, "yyyyMMdd"}, Inv, DateTimeStyles.None, d) OrElse DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
        Return Nothing
    End Function

    Private Shared Function TypeBase(ByVal decl As String) As String
        Dim s As String = If(decl, "").Replace("[", "").Replace("]", "").Replace("""", "").Trim().ToLowerInvariant()
        Dim p As Integer = s.IndexOfAny({"("c, " "c})
        Return If(p >= 0, s.Substring(0, p), s)
    End Function

    ''' <summary>SQLite's last line, ended with a period as SQL Server's messages are.</summary>
    Private Shared Function Clean(ByVal msg As String) As String
        msg = msg.Substring(msg.LastIndexOf(vbLf) + 1).Trim()
        Return If(msg.EndsWith("."), msg, msg & ".")
    End Function

    Private Sub Exec(ByVal sql As String)
        Try
            Using cmd As New SqliteCommand(sql, Conn)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As SqliteException
            Throw New SqlError(50000, Clean(ex.Message))
        End Try
    End Sub

    Private Function Scalar(ByVal sql As String) As Object
        Using cmd As New SqliteCommand(sql, Conn)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>ALTER TABLE t ADD DEFAULT (v) FOR c: the stored CREATE TABLE text gets the default (SQLite cannot alter a column).</summary>
    Private Sub AddDefault(ByVal tbl As String, ByVal col As String, ByVal expr As List(Of String))
        Dim sql As Object = Scalar("SELECT sql FROM sqlite_master WHERE type = 'table' AND name = " & Lit(tbl) & " COLLATE NOCASE")
        If sql Is Nothing OrElse IsDBNull(sql) Then Throw New SqlError(4902, "Cannot find the object """ & tbl & """ because it does not exist or you do not have permissions.")
        Dim ns As String = Translator.AddDefault(CStr(sql), col, expr)
        Exec("CREATE TEMP TABLE _is_check " & ns.Substring(ns.IndexOf("(")) & "; DROP TABLE temp._is_check")
        Dim ver As Long = CLng(Scalar("PRAGMA schema_version"))
        Exec("PRAGMA writable_schema = ON; UPDATE sqlite_master SET sql = " & Lit(ns) & " WHERE type = 'table' AND name = " & Lit(tbl) & " COLLATE NOCASE; PRAGMA schema_version = " & (ver + 1) & "; PRAGMA writable_schema = OFF")
    End Sub

    Public Function BeginTran() As Result
        TranCount += 1
        If TranCount > 1 Then Return New Result()
        Exec("BEGIN IMMEDIATE")
        TranId += 1
        Return New Result With {.TranChange = 8}
    End Function

    Public Function EndTran(ByVal commit As Boolean) As Result
        If TranCount = 0 Then Throw New SqlError(If(commit, 3902, 3903), "The " & If(commit, "COMMIT", "ROLLBACK") & " TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        TranCount = If(commit, TranCount - 1, 0)
        If TranCount > 0 Then Return New Result()
        Exec(If(commit, "COMMIT", "ROLLBACK"))
        Return New Result With {.TranChange = CByte(If(commit, 9, 10))}
    End Function

    ''' <summary>Pooled-connection reset: the open transaction is rolled back and the keys closed.</summary>
    Public Sub Reset()
        If TranCount > 0 Then TranCount = 0 : Exec("ROLLBACK")
        OpenKeys.Clear()
    End Sub

    Public Sub Close()
        Try
            Reset()
        Finally
            Conn.Close()
        End Try
    End Sub

    Private Sub LoadKeys()
        Keys.Clear()
        Using cmd As New SqliteCommand("SELECT name, kind, guid, keydata, cert FROM _sys_keys", Conn), r As SqliteDataReader = cmd.ExecuteReader()
            While r.Read()
                Keys(r.GetString(0)) = {r.GetString(1), r.GetValue(2), r.GetValue(3), Convert.ToString(r.GetValue(4))}
            End While
        End Using
    End Sub

    Private Sub AddKey(ByVal name As String, ByVal kind As String, ByVal guid As Byte(), ByVal key As Byte(), ByVal cert As String)
        LoadKeys()
        If Keys.ContainsKey(name) Then Throw New SqlError(15282, "A key or certificate with name '" & name & "' already exists in the database.")
        Using cmd As New SqliteCommand("INSERT INTO _sys_keys VALUES (@n, @k, @g, @d, @c)", Conn)
            cmd.Parameters.Add(New SqliteParameter("@n", name))
            cmd.Parameters.Add(New SqliteParameter("@k", kind))
            cmd.Parameters.Add(New SqliteParameter("@g", If(guid, CObj(DBNull.Value))))
            cmd.Parameters.Add(New SqliteParameter("@d", If(key, CObj(DBNull.Value))))
            cmd.Parameters.Add(New SqliteParameter("@c", If(cert, CObj(DBNull.Value))))
            cmd.ExecuteNonQuery()
        End Using
        LoadKeys()
    End Sub

    ''' <summary>The key record of an open key with this GUID, or Nothing.</summary>
    Private Function OpenKey(ByVal guid As Object) As Object()
        If Not TypeOf guid Is Byte() Then Return Nothing
        For Each kv As KeyValuePair(Of String, Object()) In Keys
            If CStr(kv.Value(0)) = "K" AndAlso OpenKeys.Contains(kv.Key) AndAlso CType(kv.Value(1), Byte()).SequenceEqual(CType(guid, Byte())) Then Return kv.Value
        Next
        Return Nothing
    End Function

    ''' <summary>The SQL functions that Translator's output calls (see the classes below).</summary>
    Public Shared Function CallFunction(ByVal name As String, ByVal a As Object()) As Object
        Dim s As Session = Current
        Select Case name
            Case "_ts_now"
                Return DateTime.Now.ToString(DateFormat, Inv)
            Case "_ts_date"
                If a(0) Is Nothing OrElse IsDBNull(a(0)) Then Return DBNull.Value
                If TypeOf a(0) Is Long OrElse TypeOf a(0) Is Double Then Return New DateTime(1900, 1, 1).AddDays(Convert.ToDouble(a(0))).ToString(DateFormat, Inv)
                Dim d As Object = If(TypeOf a(0) Is String, ParseDate(CStr(a(0))), Nothing)
                Return If(d Is Nothing, DBNull.Value, CObj(CDate(d).ToString(DateFormat, Inv)))
            Case "_ts_add" ' T-SQL +: joins two strings; with a number, text is taken as a number, else as a date (days added), else error 245; NULL stays NULL
                If IsDBNull(a(0)) OrElse IsDBNull(a(1)) Then Return DBNull.Value
                If TypeOf a(0) Is String AndAlso TypeOf a(1) Is String Then Return CStr(a(0)) & CStr(a(1))
                For i As Integer = 0 To 1
                    Dim l As Long, x As Double, t As String = Convert.ToString(a(i), Inv).Trim()
                    If Not TypeOf a(i) Is String Then Continue For
                    If Long.TryParse(t, NumberStyles.Integer, Inv, l) Then
                        a(i) = l
                    ElseIf Double.TryParse(t, NumberStyles.Float, Inv, x) Then
                        a(i) = x
                    ElseIf ParseDate(t) IsNot Nothing Then
                        Return CDate(ParseDate(t)).AddDays(Convert.ToDouble(a(1 - i))).ToString(DateFormat, Inv)
                    Else
                        Throw New SqlError(245, "Conversion failed when converting the varchar value '" & t & "' to data type int.")
                    End If
                Next
                If TypeOf a(0) Is Long AndAlso TypeOf a(1) Is Long Then Return CLng(a(0)) + CLng(a(1))
                Return Convert.ToDouble(a(0)) + Convert.ToDouble(a(1))
            Case "_ts_type"
                Return TypeBase(Convert.ToString(a(0)))
            Case "_ts_len" ' CHARACTER_MAXIMUM_LENGTH
                Dim decl As String = Convert.ToString(a(0)), b As String = TypeBase(decl), n As Long = 1
                Select Case b
                    Case "text", "image" : Return 2147483647L
                    Case "ntext" : Return 1073741823L
                    Case "char", "varchar", "nchar", "nvarchar", "binary", "varbinary"
                        Dim p As Integer = decl.IndexOf("(")
                        ' For a declared type such as nvarchar(max), the text between the brackets
                        ' does not parse as a number, so n stays 1. SQL Server reports -1 for max
                        ' columns.
                        If p >= 0 Then Long.TryParse(decl.Substring(p + 1, decl.IndexOf(")") - p - 1).Trim(), n)
                        Return n
                End Select
                Return DBNull.Value
            Case "_ts_colprop" ' (type, hidden, property)
                Select Case Convert.ToString(a(2)).ToUpperInvariant()
                    Case "ISIDENTITY" : Return If(Convert.ToString(a(0)).ToUpperInvariant().Contains("IDENTITY"), 1L, 0L)
                    Case "ISCOMPUTED" : Return If(Convert.ToInt64(a(1)) = 2 OrElse Convert.ToInt64(a(1)) = 3, 1L, 0L)
                End Select
                ' SQL Server's COLUMNPROPERTY answers many more properties, such as AllowsNull or
                ' Precision. Here any property other than IsIdentity and IsComputed gives NULL.
                Return DBNull.Value
            Case "_ts_objname"
                Dim parts As String() = Convert.ToString(a(0)).Split("."c)
                Return parts(parts.Length - 1).Trim("["c, "]"c, """"c)
            Case "_ts_keyguid"
                Dim k As Object() = Nothing
                If s IsNot Nothing AndAlso s.Keys.TryGetValue(Convert.ToString(a(0)), k) AndAlso CStr(k(0)) = "K" Then Return k(1)
                Return DBNull.Value
            Case "_ts_encrypt" ' (key guid, value) -> guid + IV + AES-CBC ciphertext
                Dim k As Object() = If(s Is Nothing, Nothing, s.OpenKey(a(0)))
                If k Is Nothing OrElse a(1) Is Nothing OrElse IsDBNull(a(1)) Then Return DBNull.Value
                Dim plain As Byte() = If(TypeOf a(1) Is Byte(), CType(a(1), Byte()), Encoding.UTF8.GetBytes(Convert.ToString(a(1), Inv)))
                Using aes As Aes = Aes.Create()
                    aes.Key = CType(k(2), Byte())
                    aes.GenerateIV()
                    Using enc As ICryptoTransform = aes.CreateEncryptor()
                        Return CType(k(1), Byte()).Concat(aes.IV).Concat(enc.TransformFinalBlock(plain, 0, plain.Length)).ToArray()
                    End Using
                End Using
            Case "_ts_decrypt"
                Dim b As Byte() = TryCast(a(0), Byte())
                Dim k As Object() = If(s Is Nothing OrElse b Is Nothing OrElse b.Length < 48, Nothing, s.OpenKey(b.Take(16).ToArray()))
                If k Is Nothing Then Return DBNull.Value
                Try
                    Using aes As Aes = Aes.Create()
                        aes.Key = CType(k(2), Byte())
                        aes.IV = b.Skip(16).Take(16).ToArray()
                        Using dec As ICryptoTransform = aes.CreateDecryptor()
                            Return dec.TransformFinalBlock(b, 32, b.Length - 32)
                        End Using
                    End Using
                Catch ex As CryptographicException
                    Return DBNull.Value
                End Try
        End Select
        Return DBNull.Value
    End Function

End Class

''' <summary>A scalar SQL function of the stand-in; the class name is the SQL name.</summary>
Public MustInherit Class TsFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Return Session.CallFunction(Me.GetType().Name, args)
    End Function
End Class

<SqliteFunction(Name:="_ts_now", Arguments:=0, FuncType:=FunctionType.Scalar)> Public Class _ts_now : Inherits TsFunction : End Class
<SqliteFunction(Name:="_ts_date", Arguments:=1, FuncType:=FunctionType.Scalar)> Public Class _ts_date : Inherits TsFunction : End Class
<SqliteFunction(Name:="_ts_add", Arguments:=2, FuncType:=FunctionType.Scalar)> Public Class _ts_add : Inherits TsFunction : End Class
<SqliteFunction(Name:="_ts_type", Arguments:=1, FuncType:=FunctionType.Scalar)> Public Class _ts_type : Inherits TsFunction : End Class
<SqliteFunction(Name:="_ts_len", Arguments:=1, FuncType:=FunctionType.Scalar)> Public Class _ts_len : Inherits TsFunction : End Class
<SqliteFunction(Name:="_ts_colprop", Arguments:=3, FuncType:=FunctionType.Scalar)> Public Class _ts_colprop : Inherits TsFunction : End Class
<SqliteFunction(Name:="_ts_objname", Arguments:=1, FuncType:=FunctionType.Scalar)> Public Class _ts_objname : Inherits TsFunction : End Class
<SqliteFunction(Name:="_ts_keyguid", Arguments:=1, FuncType:=FunctionType.Scalar)> Public Class _ts_keyguid : Inherits TsFunction : End Class
<SqliteFunction(Name:="_ts_encrypt", Arguments:=2, FuncType:=FunctionType.Scalar)> Public Class _ts_encrypt : Inherits TsFunction : End Class
<SqliteFunction(Name:="_ts_decrypt", Arguments:=1, FuncType:=FunctionType.Scalar)> Public Class _ts_decrypt : Inherits TsFunction : End Class

''' <summary>The TSDATE collation of datetime columns: date texts compare as dates, so '12/15/2026' finds '2026-12-15 00:00:00.000'.</summary>
<SqliteFunction(Name:="TSDATE", FuncType:=FunctionType.Collation)>
Public Class TsDateCollation
    Inherits SqliteFunction
    Public Overrides Function Compare(ByVal a As String, ByVal b As String) As Integer
        If a.Length = 23 AndAlso b.Length = 23 AndAlso a(4) = "-"c AndAlso b(4) = "-"c Then Return String.CompareOrdinal(a, b)
        Dim x As Object = Session.ParseDate(a), y As Object = Session.ParseDate(b)
        If x IsNot Nothing AndAlso y IsNot Nothing Then Return DateTime.Compare(CDate(x), CDate(y))
        Return String.CompareOrdinal(a, b)
    End Function
End Class
