' Stand-in for Microsoft SQL Server: the command line. It serves TDS on a loopback port from one
' SQLite file per database (DIR/<name>.db), or runs a T-SQL script against one database.
'   serve:  SqlServer.exe --port 14330 --data DIR --user pdexpress --password pdexpress
'   script: SqlServer.exe --data DIR --database PDExpress --script db/pdexpress.sql
Imports System.IO
Imports System.Text.RegularExpressions

Module Program

    Function Main(ByVal args As String()) As Integer
        Dim o As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To args.Length - 2 Step 2
            o(args(i).TrimStart("-"c)) = args(i + 1)
        Next
        If Not o.ContainsKey("data") OrElse Not (o.ContainsKey("script") OrElse (o.ContainsKey("port") AndAlso o.ContainsKey("user") AndAlso o.ContainsKey("password"))) Then
            Console.Error.WriteLine("usage: SqlServer.exe --port N --data DIR --user U --password P" & vbLf & "       SqlServer.exe --data DIR --database NAME --script FILE.sql")
            Return 2
        End If
        Directory.CreateDirectory(o("data"))
        If o.ContainsKey("script") Then Return RunScript(o("data"), If(o.ContainsKey("database"), o("database"), "PDExpress"), o("script"))
        Call New TdsServer(o("data"), o("user"), o("password")).Listen(CInt(o("port")))
        Return 0
    End Function

    ''' <summary>Runs the script's batches (separated by GO lines) in order; the first error stops it with exit code 1.</summary>
    Private Function RunScript(ByVal dir As String, ByVal db As String, ByVal file As String) As Integer
        Dim s As New Session(Path.Combine(dir, db & ".db"), db)
        Try
            For Each batch As String In Regex.Split(IO.File.ReadAllText(file), "^[ \t]*GO[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Try
                    s.Execute(batch, Nothing, New List(Of Result))
                Catch ex As Exception
                    Console.Error.WriteLine(file & ": " & ex.Message & vbLf & "in batch:" & vbLf & batch.Trim())
                    Return 1
                End Try
            Next
            Return 0
        Finally
            s.Close()
        End Try
    End Function

End Module
