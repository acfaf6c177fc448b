' Stand-in for Microsoft SQL Server: turns the T-SQL the programs send into SQLite statements
' (tokens, statement boundaries, TOP, dbo., INFORMATION_SCHEMA, T-SQL functions, CREATE TABLE).
Imports System.Text

Public Module Translator

    ''' <summary>Splits text into tokens: blanks and comments, 'strings' (N prefix dropped), "names" and [names], words, numbers, single symbols.</summary>
    Public Function Tokenize(ByVal sql As String) As List(Of String)
        Dim t As New List(Of String), i As Integer = 0, n As Integer = sql.Length
        While i < n
            Dim c As Char = sql(i), j As Integer = i + 1
            If Char.IsWhiteSpace(c) Then
                While j < n AndAlso Char.IsWhiteSpace(sql(j)) : j += 1 : End While
            ElseIf c = "-"c AndAlso j < n AndAlso sql(j) = "-"c Then
                While j < n AndAlso sql(j) <> vbLf : j += 1 : End While
            ElseIf c = "/"c AndAlso j < n AndAlso sql(j) = "*"c Then
                j = sql.IndexOf("*/", j + 1) : j = If(j < 0, n, j + 2)
            ElseIf c = "'"c OrElse c = """"c OrElse c = "["c OrElse ((c = "N"c OrElse c = "n"c) AndAlso j < n AndAlso sql(j) = "'"c) Then
                ' The N prefix is dropped, so N'x' and 'x' give the same token; SQL Server treats
                ' the first as nvarchar and the second as varchar.
                If c <> "'"c AndAlso c <> """"c AndAlso c <> "["c Then i += 1 : j += 1 : c = "'"c
                Dim close As Char = If(c = "["c, "]"c, c)
                Do
                    While j < n AndAlso sql(j) <> close : j += 1 : End While
                    j += 1
                    If j < n AndAlso sql(j) = close Then j += 1 Else Exit Do
                Loop
                j = Math.Min(j, n)
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".IndexOf(sql(j)) >= 0) : j += 1 : End While
            ElseIf Char.IsDigit(c) Then
                While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "."c) : j += 1 : End While
                If sql.Substring(i, j - i).StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                    t.Add("X'" & sql.Substring(i + 2, j - i - 2) & "'") : i = j : Continue While
                End If
            End If
            t.Add(sql.Substring(i, j - i))
            i = j
        End While
        Return t
    End Function

    ''' <summary>True for a token that is not a blank or a comment.</summary>
    Public Function Sig(ByVal t As String) As Boolean
        Return t.Length > 0 AndAlso Not Char.IsWhiteSpace(t(0)) AndAlso Not t.StartsWith("--") AndAlso Not t.StartsWith("/*")
    End Function

    ''' <summary>A name without its [ ] or " " quotes.</summary>
    Public Function Unq(ByVal t As String) As String
        If t.Length >= 2 AndAlso (t(0) = "["c OrElse t(0) = """"c) Then Return t.Substring(1, t.Length - 2)
        Return t
    End Function

    Public Function U(ByVal t As String) As String
        Return Unq(t).ToUpperInvariant()
    End Function

    ''' <summary>SQL literal of a text.</summary>
    Public Function Lit(ByVal s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Public Function NextSig(ByVal s As List(Of String), ByVal i As Integer) As Integer
        For k As Integer = i + 1 To s.Count - 1
            If Sig(s(k)) Then Return k
        Next
        Return -1
    End Function

    Public Function PrevSig(ByVal s As List(Of String), ByVal i As Integer) As Integer
        For k As Integer = i - 1 To 0 Step -1
            If Sig(s(k)) Then Return k
        Next
        Return -1
    End Function

    ''' <summary>Index of the ")" that closes the "(" at i.</summary>
    Public Function MatchParen(ByVal s As List(Of String), ByVal i As Integer) As Integer
        Dim d As Integer = 0
        For k As Integer = i To s.Count - 1
            If s(k) = "(" Then d += 1
            If s(k) = ")" Then d -= 1 : If d = 0 Then Return k
        Next
        Return s.Count - 1
    End Function

    ''' <summary>The significant tokens, unquoted (for keyword and name checks).</summary>
    Public Function Words(ByVal t As List(Of String)) As List(Of String)
        Return t.Where(AddressOf Sig).Select(AddressOf Unq).ToList()
    End Function

    ''' <summary>Splits a batch into statements at ";" and where a T-SQL statement keyword starts a new one.</summary>
    Public Function SplitStatements(ByVal t As List(Of String)) As List(Of List(Of String))
        Dim res As New List(Of List(Of String)), cur As New List(Of String)
        Dim depth As Integer = 0, first As String = "", prev As String = "", hasValues As Boolean = False, mainSeen As Boolean = False
        For Each tok As String In t
            If Not Sig(tok) Then cur.Add(tok) : Continue For
            Dim w As String = U(tok)
            Dim starts As Boolean = False
            If depth = 0 AndAlso first <> "" Then
                Select Case w
                    Case "SELECT"
                        starts = Not ({"UNION", "ALL", "EXCEPT", "INTERSECT", "AS", "("}.Contains(prev) OrElse (first = "INSERT" AndAlso Not hasValues) OrElse (first = "WITH" AndAlso Not mainSeen))
                    Case "INSERT", "UPDATE", "DELETE"
                        starts = prev <> "ON" AndAlso Not (first = "WITH" AndAlso Not mainSeen)
                    Case "SET"
                        starts = first <> "UPDATE" AndAlso prev <> "UPDATE" AndAlso prev <> "DELETE"
                    Case "DROP"
                        starts = first <> "ALTER"
                    Case "CREATE", "ALTER", "OPEN", "CLOSE", "DECLARE", "BEGIN", "COMMIT", "ROLLBACK", "USE", "PRINT", "TRUNCATE"
                        starts = True
                End Select
            End If
            If tok = ";" AndAlso depth = 0 OrElse starts Then
                If cur.Any(AddressOf Sig) Then res.Add(cur)
                cur = New List(Of String) : first = "" : hasValues = False : mainSeen = False
                If tok = ";" Then prev = "" : Continue For
            End If
            If tok = "(" Then depth += 1
            If tok = ")" Then depth -= 1
            If first = "" Then first = w
            If w = "VALUES" Then hasValues = True
            If depth = 0 AndAlso first = "WITH" AndAlso {"SELECT", "INSERT", "UPDATE", "DELETE"}.Contains(w) Then mainSeen = True
            cur.Add(tok) : prev = w
        Next
        If cur.Any(AddressOf Sig) Then res.Add(cur)
        Return res
    End Function

    ''' <summary>The SQLite text of one ordinary statement.</summary>
    Public Function Translate(ByVal t As List(Of String)) As String
        Dim s As New List(Of String)(t)
        Prepare(s)
        Return Emit(s, 0, s.Count)
    End Function

    ''' <summary>Drops dbo., WITH (NOLOCK), CLUSTERED and ON [PRIMARY], maps INFORMATION_SCHEMA.X to the stand-in's views, (max) to (-1), and SELECT TOP n to LIMIT n.</summary>
    Private Sub Prepare(ByVal s As List(Of String))
        Dim i As Integer = 0
        While i < s.Count
            Dim w As String = U(s(i)), k As Integer = NextSig(s, i)
            If (w = "DBO" OrElse w = "INFORMATION_SCHEMA") AndAlso k > 0 AndAlso s(k) = "." Then
                If w = "INFORMATION_SCHEMA" Then
                    Dim m As Integer = NextSig(s, k)
                    s(i) = "_is_" & Unq(s(m)).ToLowerInvariant()
                    s.RemoveRange(i + 1, m - i)
                Else
                    s.RemoveRange(i, k - i + 1) : Continue While
                End If
            ElseIf w = "MAX" AndAlso k > 0 AndAlso s(k) = ")" AndAlso PrevSig(s, i) >= 0 AndAlso s(PrevSig(s, i)) = "(" Then
                s(i) = "-1"
            ElseIf w = "WITH" AndAlso k > 0 AndAlso s(k) = "(" AndAlso (U(s(NextSig(s, k))) = "NOLOCK" OrElse U(s(NextSig(s, k))) = "PAD_INDEX") Then
                s.RemoveRange(i, MatchParen(s, k) - i + 1) : Continue While
            ElseIf w = "CLUSTERED" OrElse w = "NONCLUSTERED" OrElse ((w = "ON" OrElse w = "TEXTIMAGE_ON") AndAlso k > 0 AndAlso U(s(k)) = "PRIMARY" AndAlso s(k).StartsWith("[")) Then
                s.RemoveRange(i, If(w = "ON" OrElse w = "TEXTIMAGE_ON", k - i + 1, 1)) : Continue While
            End If
            i += 1
        End While
        For i = s.Count - 1 To 0 Step -1
            If U(s(i)) <> "SELECT" Then Continue For
            Dim k As Integer = NextSig(s, i)
            If k > 0 AndAlso (U(s(k)) = "DISTINCT" OrElse U(s(k)) = "ALL") Then k = NextSig(s, k)
            If k < 0 OrElse U(s(k)) <> "TOP" Then Continue For
            Dim a As Integer = NextSig(s, k), e As Integer = If(s(a) = "(", MatchParen(s, a), a)
            Dim n As String = String.Concat(s.GetRange(a, e - a + 1))
            Dim p As Integer = NextSig(s, e)
            ' TOP n PERCENT is removed with no LIMIT put in its place, so every row is returned;
            ' SQL Server returns only that share of the rows.
            If p > 0 AndAlso U(s(p)) = "PERCENT" Then e = p : n = ""
            s.RemoveRange(k, e - k + 1)
            Dim d As Integer = 0, j As Integer = i + 1
            While j < s.Count
                Dim w As String = U(s(j))
                If s(j) = "(" Then
                    d += 1
                ElseIf s(j) = ")" Then
                    If d = 0 Then Exit While
                    d -= 1
                ElseIf d = 0 AndAlso (w = "UNION" OrElse w = "EXCEPT" OrElse w = "INTERSECT" OrElse w = ";") Then
                    Exit While
                End If
                j += 1
            End While
            If n = "" Then Continue For
            Dim pv As Integer = PrevSig(s, i)
            Dim compound As Boolean = (j < s.Count AndAlso s(j) <> ")" AndAlso s(j) <> ";") OrElse (pv >= 0 AndAlso {"UNION", "ALL", "EXCEPT", "INTERSECT"}.Contains(U(s(pv))))
            j = PrevSig(s, j) + 1   ' before trailing blanks and comments
            If compound Then
                s.InsertRange(j, Tokenize(" LIMIT " & n & ")"))
                s.InsertRange(i, Tokenize("SELECT * FROM ("))
            Else
                s.InsertRange(j, Tokenize(" LIMIT " & n & " "))
            End If
        Next
    End Sub

    ''' <summary>Writes tokens a to b-1 as SQLite text, rewriting the T-SQL functions SQLite lacks.</summary>
    Private Function Emit(ByVal s As List(Of String), ByVal a As Integer, ByVal b As Integer) As String
        Dim sb As New StringBuilder
        Dim i As Integer = a
        While i < b
            Dim w As String = U(s(i)), k As Integer = NextSig(s, i), ops As New List(Of Integer)
            Dim c As Integer = If(Sig(s(i)), Chain(s, i, b, ops), -1)
            If c > 0 Then
                ' T-SQL + joins strings, so a chain of terms joined by + and - becomes _ts_add calls, left to right.
                Dim r As String = Emit(s, i, ops(0)).Trim()
                For n As Integer = 0 To ops.Count - 1
                    Dim t As String = Emit(s, ops(n) + 1, If(n + 1 < ops.Count, ops(n + 1), c)).Trim()
                    r = If(s(ops(n)) = "+", "_ts_add(" & r & ", " & t & ")", "(" & r & " - " & t & ")")
                Next
                sb.Append(r) : i = c
            ElseIf k > 0 AndAlso k < b AndAlso s(k) = "(" AndAlso Not s(i).StartsWith("[") AndAlso Not s(i).StartsWith("""") AndAlso Rewritten(w) Then
                Dim e As Integer = MatchParen(s, k)
                Dim args As New List(Of String), st As Integer = k + 1, d As Integer = 0
                For j As Integer = k + 1 To e
                    If s(j) = "(" Then d += 1
                    If s(j) = ")" Then d -= 1
                    If (s(j) = "," AndAlso d = 0) OrElse j = e Then args.Add(Emit(s, st, j).Trim()) : st = j + 1
                Next
                sb.Append(CallText(w, args, s.GetRange(k + 1, e - k - 1)))
                i = e + 1
            Else
                sb.Append(s(i)) : i += 1
            End If
        End While
        Return sb.ToString()
    End Function

    ''' <summary>End of the terms joined by + - * / % that start at i, with the places of its + and - in ops; -1 when no + joins them.</summary>
    Private Function Chain(ByVal s As List(Of String), ByVal i As Integer, ByVal b As Integer, ByVal ops As List(Of Integer)) As Integer
        Dim k As Integer = i
        Do
            k = Operand(s, k, b)
            Dim o As Integer = If(k < 0, -1, NextSig(s, k - 1))
            If o < 0 OrElse o >= b OrElse Not {"+", "-", "*", "/", "%"}.Contains(s(o)) Then Return If(k > 0 AndAlso ops.Any(Function(x) s(x) = "+"), k, -1)
            If s(o) = "+" OrElse s(o) = "-" Then ops.Add(o)
            k = NextSig(s, o)
            If k < 0 OrElse k >= b Then Return -1
        Loop
    End Function

    ''' <summary>End of the operand at k: a name or value (with its .parts or call), a (group), CASE ... END, or a signed operand; -1 for anything else.</summary>
    Private Function Operand(ByVal s As List(Of String), ByVal k As Integer, ByVal b As Integer) As Integer
        Dim w As String = U(s(k)), m As Integer = NextSig(s, k)
        If s(k) = "-" Then Return If(m < 0 OrElse m >= b, -1, Operand(s, m, b))
        If s(k) = "(" Then Return MatchParen(s, k) + 1
        If w = "CASE" Then
            Dim d As Integer = 0
            For j As Integer = k To b - 1
                If U(s(j)) = "CASE" Then d += 1
                If U(s(j)) = "END" Then d -= 1 : If d = 0 Then Return j + 1
            Next
            Return -1
        End If
        If Not (Char.IsLetterOrDigit(s(k)(0)) OrElse "_@#['""".IndexOf(s(k)(0)) >= 0) OrElse
           {"SELECT", "DISTINCT", "ALL", "WHERE", "AND", "OR", "NOT", "ON", "WHEN", "THEN", "ELSE", "SET", "BY", "AS", "IS", "IN", "LIKE", "BETWEEN", "HAVING", "VALUES", "RETURN", "PRINT"}.Contains(w) Then Return -1
        Dim e As Integer = k + 1, n As Integer = m
        While n > 0 AndAlso n < b AndAlso (s(n) = "." OrElse s(n) = "(")
            If s(n) = "(" Then Return MatchParen(s, n) + 1
            e = NextSig(s, n) + 1 : n = NextSig(s, e - 1)
        End While
        Return e
    End Function

    Private Function Rewritten(ByVal w As String) As Boolean
        Return {"LEFT", "RIGHT", "CONVERT", "ISNULL", "LEN", "GETDATE", "COLUMNPROPERTY", "OBJECT_ID", "ENCRYPTBYKEY", "DECRYPTBYKEY", "KEY_GUID", "SCOPE_IDENTITY"}.Contains(w)
    End Function

    Private Function CallText(ByVal w As String, ByVal a As List(Of String), ByVal raw As List(Of String)) As String
        Select Case w
            Case "LEFT" : Return "substr(" & a(0) & ", 1, " & a(1) & ")"
            Case "RIGHT" : Return "substr(" & a(0) & ", -(" & a(1) & "))"
            Case "ISNULL" : Return "ifnull(" & String.Join(", ", a) & ")"
            Case "LEN" : Return "length(rtrim(" & a(0) & "))"
            Case "GETDATE" : Return "_ts_now()"
            Case "OBJECT_ID" : Return "_ts_objname(" & a(0) & ")"
            Case "ENCRYPTBYKEY" : Return "_ts_encrypt(" & String.Join(", ", a) & ")"
            Case "DECRYPTBYKEY" : Return "_ts_decrypt(" & a(0) & ")"
            Case "KEY_GUID" : Return "_ts_keyguid(" & a(0) & ")"
            Case "SCOPE_IDENTITY" : Return "last_insert_rowid()"
            Case "COLUMNPROPERTY"
                Dim obj As String = If(a(0).StartsWith("_ts_objname("), a(0), "_ts_objname(" & a(0) & ")")
                Return "(SELECT _ts_colprop(type, hidden, " & a(2) & ") FROM pragma_table_xinfo(" & obj & ") WHERE name = " & a(1) & " COLLATE NOCASE)"
            Case Else ' CONVERT(type, x [, style])
                Dim tw As List(Of String) = Words(raw)
                ' Any third argument, the style, is ignored here; SQL Server uses it to choose the
                ' date or number format of the result.
                Dim ty As String = tw(0).ToUpperInvariant(), x As String = a(1)
                Select Case ty
                    Case "CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT", "SYSNAME"
                        Dim len As Integer = 0
                        If tw.Count > 3 AndAlso tw(1) = "(" Then Integer.TryParse(tw(2), len)
                        Return If(len > 0, "(substr(CAST(" & x & " AS TEXT), 1, " & len & ") COLLATE NOCASE)", "(CAST(" & x & " AS TEXT) COLLATE NOCASE)")
                    ' A cast to INTEGER keeps a value such as 5 as 5, while SQL Server converts
                    ' any nonzero value to 1 when the target is bit.
                    Case "INT", "BIGINT", "SMALLINT", "TINYINT", "BIT" : Return "CAST(" & x & " AS INTEGER)"
                    ' Money and decimal values become floating point here, so they are no longer
                    ' exact as they are in SQL Server.
                    Case "FLOAT", "REAL", "MONEY", "SMALLMONEY", "DECIMAL", "NUMERIC" : Return "CAST(" & x & " AS REAL)"
                    Case "DATETIME", "DATE", "SMALLDATETIME", "DATETIME2" : Return "_ts_date(" & x & ")"
                    Case "VARBINARY", "BINARY", "IMAGE" : Return "CAST(" & x & " AS BLOB)"
                    ' Any other type name becomes text here, even one that SQL Server would reject
                    ' as unknown.
                    Case Else : Return "CAST(" & x & " AS TEXT)"
                End Select
        End Select
    End Function

    ''' <summary>Elements of a parenthesised list, split at its top-level commas (tokens between "(" at i and its ")").</summary>
    Public Function ListItems(ByVal s As List(Of String), ByVal i As Integer) As List(Of List(Of String))
        Dim res As New List(Of List(Of String)), cur As New List(Of String), d As Integer = 0
        For j As Integer = i + 1 To MatchParen(s, i) - 1
            If s(j) = "(" Then d += 1
            If s(j) = ")" Then d -= 1
            If s(j) = "," AndAlso d = 0 Then res.Add(cur) : cur = New List(Of String) Else cur.Add(s(j))
        Next
        res.Add(cur)
        Return res
    End Function

    ''' <summary>
    ''' CREATE TABLE in SQLite: text columns compare without case, datetime columns take the TSDATE
    ''' collation and a trigger that stores their text in one sortable form, IDENTITY columns are
    ''' numbered by a trigger, and the declared PRIMARY KEY / FOREIGN KEY constraints are recorded
    ''' in _is_keys for the INFORMATION_SCHEMA views.
    ''' </summary>
    Public Function CreateTable(ByVal t As List(Of String)) As List(Of String)
        Dim s As New List(Of String)(t)
        Prepare(s)
        Dim ti As Integer = s.FindIndex(Function(x) U(x) = "TABLE")
        Dim tbl As String = Unq(s(NextSig(s, ti))), op As Integer = s.IndexOf("(")
        Dim q As String = """" & tbl & """"
        Dim cols As New List(Of String), keys As New List(Of String), dates As New List(Of String), ident As String = Nothing, seed As String = "1", incr As String = "1"
        For Each el As List(Of String) In ListItems(s, op)
            Dim w As List(Of String) = Words(el), uw As List(Of String) = w.Select(Function(x) x.ToUpperInvariant()).ToList()
            If uw.Count = 0 Then Continue For
            Dim isCol As Boolean = Not {"CONSTRAINT", "PRIMARY", "FOREIGN", "UNIQUE", "CHECK"}.Contains(uw(0))
            Dim col As String = If(isCol, w(0), Nothing)
            ' constraints: PRIMARY KEY [(cols)] and [FOREIGN KEY (cols)] REFERENCES t [(cols)]
            For j As Integer = 0 To uw.Count - 1
                Dim nm As String = If(j >= 2 AndAlso uw(j - 2) = "CONSTRAINT", w(j - 1), Nothing)
                If uw(j) = "PRIMARY" Then
                    Dim names As List(Of String) = NameList(w, j + 2, col)
                    For o As Integer = 0 To names.Count - 1
                        keys.Add(KeyRow(If(nm, "PK__" & tbl), "PRIMARY KEY", tbl, names(o), o + 1, Nothing, Nothing))
                    Next
                ElseIf uw(j) = "FOREIGN" OrElse uw(j) = "REFERENCES" Then
                    Dim r As Integer = uw.IndexOf("REFERENCES", j)
                    Dim names As List(Of String) = If(uw(j) = "FOREIGN", NameList(w, j + 2, Nothing), New List(Of String) From {col})
                    Dim rcols As List(Of String) = NameList(w, r + 2, Nothing)
                    For o As Integer = 0 To names.Count - 1
                        keys.Add(KeyRow(If(nm, "FK__" & tbl & "__" & names(o)), "FOREIGN KEY", tbl, names(o), o + 1, w(r + 1), If(o < rcols.Count, rcols(o), Nothing)))
                    Next
                    j = r
                End If
            Next
            Dim e As New List(Of String)(el)
            If isCol Then
                Dim ty As String = If(uw.Count > 1, uw(1), "")
                Dim ti2 As Integer = NextSig(e, e.FindIndex(AddressOf Sig))
                If ti2 > 0 Then e(ti2) = Unq(e(ti2))   ' [varchar](20): SQLite keeps no bracketed type name
                Dim id As Integer = uw.IndexOf("IDENTITY")
                If id > 0 Then
                    ident = col
                    If id + 4 < w.Count AndAlso w(id + 1) = "(" Then seed = w(id + 2) : incr = w(id + 4)
                    Dim nn As Integer = e.FindIndex(Function(x) U(x) = "NOT")
                    If nn >= 0 AndAlso U(e(NextSig(e, nn))) = "NULL" Then e.RemoveRange(nn, NextSig(e, nn) - nn + 1)
                End If
                Dim ci As Integer = e.FindIndex(Function(x) U(x) = "COLLATE")
                If ci >= 0 Then
                    Dim cn As Integer = NextSig(e, ci)
                    ' A collation name that contains _CS becomes BINARY and any other becomes
                    ' NOCASE, so only case sensitivity is kept, not the other rules of the SQL
                    ' Server collation.
                    e(cn) = If(U(e(cn)).Contains("_CS"), "BINARY", "NOCASE")
                ElseIf {"CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT", "SYSNAME", "UNIQUEIDENTIFIER"}.Contains(ty) Then
                    e.Add(" COLLATE NOCASE")
                ElseIf {"DATETIME", "DATE", "SMALLDATETIME", "DATETIME2"}.Contains(ty) Then
                    e.Add(" COLLATE TSDATE") : dates.Add(col)
                End If
            End If
            cols.Add(Emit(e, 0, e.Count).Trim())
        Next
        Dim res As New List(Of String)
        res.Add("CREATE TABLE " & q & " (" & vbCrLf & "  " & String.Join("," & vbCrLf & "  ", cols) & ")")
        If ident IsNot Nothing Then
            Dim c As String = """" & ident & """"
            res.Add("INSERT OR REPLACE INTO _is_ident VALUES (" & Lit(tbl) & ", " & seed & " - " & incr & ")")
            res.Add("CREATE TRIGGER ""_id_" & tbl & """ AFTER INSERT ON " & q & " WHEN NEW." & c & " IS NULL BEGIN " &
                    "UPDATE _is_ident SET last = max(last, ifnull((SELECT max(" & c & ") FROM " & q & "), last)) + " & incr & " WHERE tbl = " & Lit(tbl) & "; " &
                    "UPDATE " & q & " SET " & c & " = (SELECT last FROM _is_ident WHERE tbl = " & Lit(tbl) & ") WHERE rowid = NEW.rowid; END")
        End If
        If dates.Count > 0 Then
            Dim bad As String = String.Join(" OR ", dates.Select(Function(d) "(NEW.""" & d & """ IS NOT NULL AND _ts_date(NEW.""" & d & """) IS NULL)"))
            Dim fix As String = String.Join(", ", dates.Select(Function(d) """" & d & """ = _ts_date(""" & d & """)"))
            For Each ev As String In {"INSERT", "UPDATE"}
                res.Add("CREATE TRIGGER ""_dt_" & ev & "_" & tbl & """ AFTER " & ev & " ON " & q & " BEGIN " &
                        "SELECT RAISE(ABORT, 'Conversion failed when converting date and/or time from character string.') WHERE " & bad & "; " &
                        "UPDATE " & q & " SET " & fix & " WHERE rowid = NEW.rowid; END")
            Next
        End If
        res.Add("DELETE FROM _is_keys WHERE TABLE_NAME = " & Lit(tbl))
        res.AddRange(keys)
        Return res
    End Function

    ''' <summary>Names inside the parentheses at w(i), or the column itself when there are none.</summary>
    Private Function NameList(ByVal w As List(Of String), ByVal i As Integer, ByVal col As String) As List(Of String)
        Dim res As New List(Of String)
        If i < w.Count AndAlso w(i) = "(" Then
            i += 1
            While i < w.Count AndAlso w(i) <> ")"
                If w(i) <> "," AndAlso w(i).ToUpperInvariant() <> "ASC" AndAlso w(i).ToUpperInvariant() <> "DESC" Then res.Add(w(i))
                i += 1
            End While
        End If
        If res.Count = 0 AndAlso col IsNot Nothing Then res.Add(col)
        Return res
    End Function

    Private Function KeyRow(ByVal name As String, ByVal type As String, ByVal tbl As String, ByVal col As String, ByVal ord As Integer, ByVal rt As String, ByVal rc As String) As String
        Return "INSERT INTO _is_keys VALUES (" & Lit(name) & ", " & Lit(type) & ", " & Lit(tbl) & ", " & Lit(col) & ", " & ord & ", " &
               If(rt Is Nothing, "NULL", Lit(rt)) & ", " & If(rc Is Nothing, "NULL", Lit(rc)) & ")"
    End Function

    ''' <summary>The stored CREATE TABLE text with DEFAULT (expr) added to one column (ALTER TABLE t ADD DEFAULT (v) FOR c).</summary>
    Public Function AddDefault(ByVal createSql As String, ByVal col As String, ByVal expr As List(Of String)) As String
        Dim s As List(Of String) = Tokenize(createSql)
        Dim op As Integer = s.IndexOf("(")
        Dim items As List(Of List(Of String)) = ListItems(s, op)
        Dim found As Boolean = False
        For Each el As List(Of String) In items
            Dim w As List(Of String) = Words(el)
            If w.Count = 0 OrElse Not String.Equals(w(0), col, StringComparison.OrdinalIgnoreCase) Then Continue For
            If w.Any(Function(x) x.ToUpperInvariant() = "DEFAULT") Then Throw New SqlError(1781, "Column already has a DEFAULT bound to it.")
            el.Add(" DEFAULT (" & Translate(expr).Trim() & ")")
            found = True
        Next
        If Not found Then Throw New SqlError(1752, "Column '" & col & "' in table is invalid for creating a default constraint.")
        Return String.Concat(s.GetRange(0, op + 1)) & vbCrLf & "  " & String.Join("," & vbCrLf & "  ", items.Select(Function(el) String.Concat(el).Trim())) & ")"
    End Function

End Module
