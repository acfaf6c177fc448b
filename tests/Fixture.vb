Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Data.SqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the SQL Server stand-in on a free loopback port with a fresh database made from
''' db/pdexpress.sql, and writes pdexpress.config beside the runner (Application.StartupPath).
''' </summary>
Public Class Db
    Implements IDisposable

    Public Shared Port As Integer
    Public Shared DataFolder As String
    Public Shared ReadOnly Root As String = FindRoot()
    Public Shared ReadOnly Property ConnectionString As String
        Get
            Return "server=127.0.0.1," & Port & ";database=PDExpress;uid=pdexpress;pwd=pdexpress;"
        End Get
    End Property
    Private ReadOnly Server As Process

    Public Sub New()
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        DataFolder = Path.Combine(Path.GetTempPath(), "pdexpress-tests-" & Port)
        If Directory.Exists(DataFolder) Then Directory.Delete(DataFolder, True)
        Directory.CreateDirectory(DataFolder)
        RunScript(Path.Combine(Root, "db", "pdexpress.sql"))
        Server = StartServer("--port " & Port & " --user pdexpress --password pdexpress")
        Do
            Dim Line As String = Server.StandardOutput.ReadLine()
            If Line Is Nothing Then Throw New Exception("The SQL Server stand-in did not start.")
            If Line.StartsWith("listening") Then Exit Do
        Loop
        WriteConfig()
    End Sub

    ''' <summary>Puts the project's pdexpress.config beside the runner, pointed at this stand-in.</summary>
    Public Shared Sub WriteConfig()
        File.Copy(Path.Combine(Root, "pdexpress.config"), Path.Combine(Application.StartupPath, "pdexpress.config"), True)
        Reports.Common.UpdateAppSetting("SQLServerName", "127.0.0.1," & Port)
    End Sub

    Public Shared Sub RunScript(ByVal ScriptFile As String)
        Dim p As Process = StartServer("--database PDExpress --script """ & ScriptFile & """")
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New Exception("Script failed: " & p.StandardError.ReadToEnd())
    End Sub

    Private Shared Function StartServer(ByVal Arguments As String) As Process
        Dim Info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe") & """ --data """ & DataFolder & """ " & Arguments)
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Info.RedirectStandardError = True
        Return Process.Start(Info)
    End Function

    Private Shared Function FindRoot() As String
        Dim Folder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Folder, "pdexpress.config")) AndAlso Directory.Exists(Path.Combine(Folder, "db"))
            Folder = Path.GetDirectoryName(Folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Folder
    End Function

    ''' <summary>Runs one statement with @p0, @p1... parameters and returns the first value.</summary>
    Public Shared Function Scalar(ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
        Using Cn As New SqlConnection(ConnectionString)
            Cn.Open()
            Using Cmd As New SqlCommand(Sql, Cn)
                For i As Integer = 0 To Values.Length - 1
                    Cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Return Cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Server.HasExited Then Server.Kill()
    End Sub
End Class

<CollectionDefinition("Db")>
Public Class DbCollection
    Implements ICollectionFixture(Of Db)
End Class

''' <summary>
''' Answers the message boxes and input boxes a call shows: a Windows Forms timer on the test's
''' thread runs inside their modal loops, records each text and clicks the next answer given.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly Answers As Queue(Of String)
    Private WithEvents Tick As New Timer With {.Interval = 100}

    Public Sub New(ByVal ParamArray Answers() As String)
        Me.Answers = New Queue(Of String)(Answers)
        Tick.Start()
    End Sub

    Private Sub Tick_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tick.Tick
        For Each Dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not Dialog.Modal OrElse Not Dialog.Visible Then Continue For
            ' Mono's message box draws its text itself and keeps it in a field of its own.
            Dim Texts = AllControls(Dialog).Where(Function(c) TypeOf c Is Label OrElse TypeOf c Is TextBox).Select(Function(c) c.Text) _
                .Concat(Dialog.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly) _
                .Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(Dialog))))
            Shown.Add(Dialog.Text & ": " & String.Join(" ", Texts))
            Dim Answer As String = If(Answers.Count > 0, Answers.Dequeue(), "OK")
            Dim Input As TextBox = AllControls(Dialog).OfType(Of TextBox)().FirstOrDefault()
            If Input IsNot Nothing AndAlso Answer.StartsWith("=") Then
                Input.Text = Answer.Substring(1)
                Answer = "OK"
            End If
            Dim Target As Button = AllControls(Dialog).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = Answer)
            If Target Is Nothing Then Throw New Exception("No button " & Answer & " on " & Dialog.Text)
            Target.PerformClick()
        Next
    End Sub

    Private Shared Function AllControls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Public ReadOnly Property Text As String
        Get
            Return String.Join(vbLf, Shown)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Tick.Stop()
        Tick.Dispose()
    End Sub
End Class
