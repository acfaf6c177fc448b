' Stand-in for Microsoft SQL Server: the TDS 7.4 server side that Mono's System.Data.SqlClient talks
' to (PRELOGIN, LOGIN7, SQL batch, sp_executesql RPC, transaction manager requests, attention).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class TdsServer
    Public ReadOnly DataDir As String, User As String, Password As String

    Public Sub New(ByVal dataDir As String, ByVal user As String, ByVal password As String)
        Me.DataDir = dataDir : Me.User = user : Me.Password = password
    End Sub

    ''' <summary>Serves loopback connections on the port until the process is killed.</summary>
    Public Sub Listen(ByVal port As Integer)
        ' Only the loopback address is bound, so no other machine can connect; SQL Server can
        ' listen on network addresses.
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        Console.WriteLine("listening on " & port)
        Console.Out.Flush()
        Do
            Dim c As TcpClient = l.AcceptTcpClient()
            Dim th As New Thread(Sub() Call New TdsConnection(Me, c).Serve()) With {.IsBackground = True}
            th.Start()
        Loop
    End Sub

    ''' <summary>The SQLite file of a database name (any letter case), or Nothing.</summary>
    Public Function FindDatabase(ByVal name As String) As String
        If name = "" OrElse name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then Return Nothing
        For Each f As String In Directory.GetFiles(DataDir, "*.db")
            If String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
        Next
        Return Nothing
    End Function
End Class

''' <summary>One client connection: reads request messages and writes the token stream answers.</summary>
Friend Class TdsConnection
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}   ' Latin1_General CI AS, code page 1252
    Private Shared ReadOnly Ansi As Encoding = GetAnsi()
    Private ReadOnly Server As TdsServer, Client As TcpClient, Net As NetworkStream
    Private ReadOnly Out As New MemoryStream
    Private ReadOnly W As BinaryWriter
    Private Session As Session
    Private PacketId As Byte = 1

    Public Sub New(ByVal server As TdsServer, ByVal client As TcpClient)
        Me.Server = server : Me.Client = client
        client.NoDelay = True
        Net = client.GetStream()
        W = New BinaryWriter(Out)
    End Sub

    Private Shared Function GetAnsi() As Encoding
        Try
            Return Encoding.GetEncoding(1252)
        Catch ex As Exception
            Return Encoding.GetEncoding(28591)
        End Try
    End Function

    Public Sub Serve()
        Try
            Do
                Dim type As Integer, reset As Boolean
                Dim p As Byte() = ReadMessage(type, reset)
                If p Is Nothing Then Exit Do
                If Session Is Nothing AndAlso type <> &H12 AndAlso type <> &H10 Then Exit Do
                If reset AndAlso Session IsNot Nothing Then Session.Reset()
                Select Case type
                    Case &H12 ' PRELOGIN: version, encryption not supported, no MARS
                        ' This server never agrees to TLS, unlike SQL Server, so a client that
                        ' insists on an encrypted connection cannot get past this step.
                        W.Write(New Byte() {0, 0, 16, 0, 6, 1, 0, 22, 0, 1, 4, 0, 23, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2, 0})
                    Case &H10 : Login(p)
                    Case &H1 : Answer(Encoding.Unicode.GetString(p, Hdr(p), p.Length - Hdr(p)), Nothing, False)
                    Case &H3 : Rpc(p)
                    Case &HE : Transaction(p)
                    ' Requests are handled one at a time, so an attention only arrives after the
                    ' previous answer has been sent and nothing is cancelled; SQL Server stops the
                    ' batch that is still running.
                    Case &H6 : Done(&HFD, &H20, 0, 0)   ' attention acknowledged
                End Select
                Flush()
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            If Session IsNot Nothing Then Session.Close()
            Client.Close()
        End Try
    End Sub

    ''' <summary>One request message, reassembled from its packets; Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef type As Integer, ByRef reset As Boolean) As Byte()
        Dim ms As New MemoryStream, h(7) As Byte
        Do
            If Not ReadFull(h) Then Return Nothing
            type = h(0)
            If ms.Length = 0 Then reset = (h(1) And &H8) <> 0
            Dim b((CInt(h(2)) << 8 Or h(3)) - 9) As Byte
            If Not ReadFull(b) Then Return Nothing
            ms.Write(b, 0, b.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadFull(ByVal b As Byte()) As Boolean
        Dim o As Integer = 0
        While o < b.Length
            Dim r As Integer = Net.Read(b, o, b.Length - o)
            If r <= 0 Then Return False
            o += r
        End While
        Return True
    End Function

    ''' <summary>Sends the written tokens as tabular-result packets of at most 4096 bytes.</summary>
    Private Sub Flush()
        Dim data As Byte() = Out.ToArray(), pos As Integer = 0
        Out.SetLength(0)
        While pos < data.Length
            ' Packets here are always cut at 4096 bytes, whatever packet size the client asked for
            ' in LOGIN7, whereas SQL Server uses the packet size agreed at login.
            Dim n As Integer = Math.Min(4096 - 8, data.Length - pos)
            Dim h As Byte() = {4, CByte(If(pos + n >= data.Length, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, PacketId, 0}
            PacketId = CByte((PacketId + 1) And &HFF)
            Net.Write(h, 0, 8)
            Net.Write(data, pos, n)
            pos += n
        End While
    End Sub

    Private Shared Function Hdr(ByVal p As Byte()) As Integer   ' length of ALL_HEADERS
        Return BitConverter.ToInt32(p, 0)
    End Function

    Private Shared Function BVarChar(ByVal s As String) As Byte()
        Return New Byte() {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function

    Private Sub Done(ByVal token As Byte, ByVal status As Integer, ByVal cmd As Integer, ByVal count As Long)
        W.Write(token) : W.Write(CUShort(status)) : W.Write(CUShort(cmd)) : W.Write(CULng(count))
    End Sub

    Private Sub EnvChange(ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        W.Write(CByte(&HE3)) : W.Write(CUShort(1 + newValue.Length + oldValue.Length)) : W.Write(type) : W.Write(newValue) : W.Write(oldValue)
    End Sub

    Private Sub ErrorToken(ByVal number As Integer, ByVal cls As Byte, ByVal msg As String)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        W.Write(CByte(&HAA)) : W.Write(CUShort(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + 1 + 4))
        W.Write(number) : W.Write(CByte(1)) : W.Write(cls)
        W.Write(CUShort(msg.Length)) : W.Write(Encoding.Unicode.GetBytes(msg))
        W.Write(CByte(0)) : W.Write(CByte(0)) : W.Write(1)   ' no server name, no procedure, line 1
    End Sub

    ''' <summary>LOGIN7: the started user and password only, and an existing database.</summary>
    Private Sub Login(ByVal p As Byte())
        Dim text As Func(Of Integer, String) = Function(i) Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, i), BitConverter.ToUInt16(p, i + 2) * 2)
        Dim user As String = text(40), db As String = text(68)
        Dim pw(BitConverter.ToUInt16(p, 46) * 2 - 1) As Byte
        For i As Integer = 0 To pw.Length - 1
            Dim b As Integer = p(BitConverter.ToUInt16(p, 44) + i) Xor &HA5
            pw(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim file As String = Nothing
        ' Only the one user and password given at start-up can log in, the user name in any letter
        ' case and the password exactly; SQL Server checks against its own set of logins.
        If String.Equals(user, Server.User, StringComparison.OrdinalIgnoreCase) AndAlso Encoding.Unicode.GetString(pw) = Server.Password Then
            file = Server.FindDatabase(db)
            If file Is Nothing Then ErrorToken(4060, 11, "Cannot open database """ & db & """ requested by the login. The login failed.")
        End If
        If file Is Nothing Then
            ErrorToken(18456, 14, "Login failed for user '" & user & "'.")
            Done(&HFD, 2, 0, 0)
            Return
        End If
        Session = New Session(file, Path.GetFileNameWithoutExtension(file))
        EnvChange(1, BVarChar(Path.GetFileNameWithoutExtension(file)), BVarChar("master"))
        EnvChange(7, New Byte() {5}.Concat(Collation).ToArray(), {0})
        Dim prog As Byte() = BVarChar("SQL Server")
        W.Write(CByte(&HAD)) : W.Write(CUShort(1 + 4 + prog.Length + 4))
        W.Write(CByte(1)) : W.Write(New Byte() {&H74, 0, 0, 4}) : W.Write(prog) : W.Write(New Byte() {16, 0, 0, 0})
        Done(&HFD, 0, 0, 0)
    End Sub

    ''' <summary>RPC: sp_executesql with the statement, the declarations, then the named parameters.</summary>
    Private Sub Rpc(ByVal p As Byte())
        Dim pos As Integer = Hdr(p), proc As String = "sp_executesql"
        Dim nl As Integer = BitConverter.ToUInt16(p, pos)
        If nl = &HFFFF Then
            If BitConverter.ToUInt16(p, pos + 2) <> 10 Then proc = "#" & BitConverter.ToUInt16(p, pos + 2)
            pos += 4
        Else
            proc = Encoding.Unicode.GetString(p, pos + 2, nl * 2) : pos += 2 + nl * 2
        End If
        pos += 2
        Dim values As New List(Of Object), prms As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Try
            ' Every procedure other than sp_executesql gets error 2812 here, including procedures
            ' that exist in SQL Server, which would run them.
            If Not proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then Throw New SqlError(2812, "Could not find stored procedure '" & proc & "'.")
            While pos < p.Length AndAlso p(pos) <> &H80 AndAlso p(pos) <> &HFF
                Dim name As String = Encoding.Unicode.GetString(p, pos + 1, p(pos) * 2)
                pos += 2 + p(pos) * 2
                Dim v As Object = ReadValue(p, pos)
                If values.Count >= 2 Then prms(name) = Session.Param(v)
                values.Add(v)
            End While
        Catch ex As SqlError
            Send(New List(Of Result), ex, True)
            Return
        End Try
        Answer(Convert.ToString(values(0)), prms, True)
    End Sub

    ''' <summary>One parameter value (TYPE_INFO then the value) as a .NET value or DBNull.</summary>
    Private Shared Function ReadValue(ByVal p As Byte(), ByRef pos As Integer) As Object
        Dim t As Integer = p(pos)
        pos += 1
        Select Case t
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24 ' INTN BITN FLTN DATETIMN MONEYN GUID
                Dim l As Integer = p(pos + 1)
                pos += 2 + l
                If l = 0 Then Return DBNull.Value
                Dim i As Integer = pos - l
                Select Case t
                    Case &H26 : Return If(l = 1, CLng(p(i)), If(l = 2, CLng(BitConverter.ToInt16(p, i)), If(l = 4, CLng(BitConverter.ToInt32(p, i)), BitConverter.ToInt64(p, i))))
                    Case &H68 : Return p(i) <> 0
                    Case &H6D : Return If(l = 4, CDbl(BitConverter.ToSingle(p, i)), BitConverter.ToDouble(p, i))
                    Case &H6F
                        If l = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(p, i)).AddMinutes(BitConverter.ToUInt16(p, i + 2))
                        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(p, i)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(p, i + 4) * 100000.0 / 3)))
                    Case &H6E : Return If(l = 4, BitConverter.ToInt32(p, i), CLng(BitConverter.ToInt32(p, i)) << 32 Or BitConverter.ToUInt32(p, i + 4)) / 10000.0
                    Case Else : Return New Guid(p.Skip(i).Take(16).ToArray()).ToString().ToUpperInvariant()
                End Select
            Case &H6A, &H6C ' DECIMALN NUMERICN: max length, precision, scale, then length, sign, magnitude
                Dim scale As Integer = p(pos + 2), l As Integer = p(pos + 3)
                pos += 4 + l
                If l = 0 Then Return DBNull.Value
                Dim m As New Numerics.BigInteger(p.Skip(pos - l + 1).Take(l - 1).Concat({CByte(0)}).ToArray())
                ' The decimal becomes a Double here, as money does above, so values with many
                ' digits lose precision that SQL Server keeps exactly.
                Return If(p(pos - l) = 0, -1, 1) * CDbl(m) / Math.Pow(10, scale)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD ' varchar char nvarchar nchar varbinary binary
                Dim max As Integer = BitConverter.ToUInt16(p, pos)
                pos += If(t = &HA5 OrElse t = &HAD, 2, 7)
                Dim b As Byte()
                If max = &HFFFF Then
                    b = ReadPlp(p, pos)
                Else
                    Dim l As Integer = BitConverter.ToUInt16(p, pos)
                    pos += 2
                    If l = &HFFFF Then Return DBNull.Value
                    b = p.Skip(pos).Take(l).ToArray() : pos += l
                End If
                If b Is Nothing Then Return DBNull.Value
                Return Decode(t, b)
            Case &H23, &H63, &H22 ' text ntext image
                pos += If(t = &H22, 4, 9)
                Dim l As Integer = BitConverter.ToInt32(p, pos)
                pos += 4
                If l = -1 Then Return DBNull.Value
                Dim b As Byte() = p.Skip(pos).Take(l).ToArray()
                pos += l
                Return Decode(t, b)
        End Select
        ' Parameter types outside the cases above are refused with 8016 here, while SQL Server
        ' accepts many more TDS types.
        Throw New SqlError(8016, "The parameter type 0x" & t.ToString("X2") & " is not supported.")
    End Function

    Private Shared Function Decode(ByVal t As Integer, ByVal b As Byte()) As Object
        Select Case t
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(b)
            Case &HA7, &HAF, &H23 : Return Ansi.GetString(b)
        End Select
        Return b
    End Function

    ''' <summary>A PLP value: total length, chunks, zero terminator; Nothing for NULL.</summary>
    Private Shared Function ReadPlp(ByVal p As Byte(), ByRef pos As Integer) As Byte()
        Dim total As ULong = BitConverter.ToUInt64(p, pos)
        pos += 8
        If total = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim l As Integer = BitConverter.ToInt32(p, pos)
            pos += 4
            If l = 0 Then Exit Do
            ms.Write(p, pos, l) : pos += l
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>Transaction manager request: begin (5), commit (7) or rollback (8) of the session's transaction.</summary>
    Private Sub Transaction(ByVal p As Byte())
        Dim res As New List(Of Result)
        Try
            Select Case BitConverter.ToUInt16(p, Hdr(p))
                Case 5 : res.Add(Session.BeginTran())
                Case 7 : res.Add(Session.EndTran(True))
                Case 8 : res.Add(Session.EndTran(False))
            End Select
        Catch ex As SqlError
            Send(res, ex, False)
            Return
        End Try
        Send(res, Nothing, False)
    End Sub

    Private Sub Answer(ByVal sql As String, ByVal prms As Dictionary(Of String, Object), ByVal rpc As Boolean)
        Dim res As New List(Of Result), err As SqlError = Nothing
        Try
            Session.Execute(sql, prms, res)
        Catch ex As SqlError
            err = ex
        Catch ex As Exception
            ' Any other exception from the session comes back as number 50000 with its own
            ' message, where SQL Server would send the number of the specific error.
            err = New SqlError(50000, ex.Message)
        End Try
        Send(res, err, rpc)
    End Sub

    ''' <summary>Writes each statement's ENVCHANGE, rows and DONE (DONEINPROC for RPC), then the error if any.</summary>
    Private Sub Send(ByVal res As List(Of Result), ByVal err As SqlError, ByVal rpc As Boolean)
        Dim tok As Byte = CByte(If(rpc, &HFF, &HFD))
        Dim tran As Byte() = New Byte() {8}.Concat(BitConverter.GetBytes(Session.TranId)).ToArray()
        For i As Integer = 0 To res.Count - 1
            Dim r As Result = res(i)
            If r.TranChange = 8 Then EnvChange(8, tran, {0})
            If r.TranChange > 8 Then EnvChange(r.TranChange, {0}, tran)
            If r.IsQuery Then Rows(r)
            Dim more As Boolean = rpc OrElse i < res.Count - 1 OrElse err IsNot Nothing
            Done(tok, If(more, 1, 0) Or If(r.Count >= 0, &H10, 0), r.Command, Math.Max(r.Count, 0))
        Next
        If err IsNot Nothing Then
            ErrorToken(err.Number, err.Severity, err.Message)
            Done(tok, If(rpc, 3, 2), 0, 0)
        ElseIf res.Count = 0 AndAlso Not rpc Then
            Done(&HFD, 0, 0, 0)
        End If
        If rpc Then
            W.Write(CByte(&H79)) : W.Write(0)
            Done(&HFE, If(err Is Nothing, 0, 2), &HE0, 0)
        End If
    End Sub

    ''' <summary>COLMETADATA and ROW tokens: int, bigint, float, datetime, bit, varbinary(max), nvarchar(max).</summary>
    Private Sub Rows(ByVal r As Result)
        ' Result columns are described only with these few types, and any other type goes out as
        ' nvarchar(max); SQL Server reports each column's declared type, length and precision.
        W.Write(CByte(&H81)) : W.Write(CUShort(r.Names.Count))
        For i As Integer = 0 To r.Names.Count - 1
            W.Write(0) : W.Write(CUShort(9))
            Select Case r.Types(i)
                Case "int" : W.Write(New Byte() {&H26, 4})
                Case "bigint" : W.Write(New Byte() {&H26, 8})
                Case "float" : W.Write(New Byte() {&H6D, 8})
                Case "datetime" : W.Write(New Byte() {&H6F, 8})
                Case "bit" : W.Write(New Byte() {&H68, 1})
                Case "binary" : W.Write(New Byte() {&HA5, &HFF, &HFF})
                Case Else : W.Write(New Byte() {&HE7, &HFF, &HFF}) : W.Write(Collation)
            End Select
            Dim name As String = r.Names(i)
            W.Write(BVarChar(If(name.Length > 128, name.Substring(0, 128), name)))
        Next
        For Each row As Object() In r.Rows
            W.Write(CByte(&HD1))
            For i As Integer = 0 To row.Length - 1
                Dim v As Object = row(i), ty As String = r.Types(i)
                If IsDBNull(v) Then
                    If ty = "binary" OrElse ty = "text" Then W.Write(ULong.MaxValue) Else W.Write(CByte(0))
                    Continue For
                End If
                Select Case ty
                    Case "int" : W.Write(CByte(4)) : W.Write(CInt(v))
                    Case "bigint" : W.Write(CByte(8)) : W.Write(CLng(v))
                    Case "float" : W.Write(CByte(8)) : W.Write(CDbl(v))
                    Case "bit" : W.Write(CByte(1)) : W.Write(CByte(If(CBool(v), 1, 0)))
                    Case "datetime"
                        Dim d As DateTime = CDate(v)
                        Dim days As Integer = (d.Date - New DateTime(1900, 1, 1)).Days
                        Dim ticks As Long = CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0))
                        If ticks >= 25920000 Then days += 1 : ticks = 0
                        W.Write(CByte(8)) : W.Write(days) : W.Write(CUInt(ticks))
                    Case Else
                        Dim b As Byte() = If(ty = "binary", CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v)))
                        W.Write(CULng(b.Length))
                        If b.Length > 0 Then W.Write(b.Length) : W.Write(b)
                        W.Write(0)
                End Select
            Next
        Next
    End Sub
End Class
