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
        Dim Info As New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(GetType(Db).Assembly.Location), "SqlServer.exe") & """ --data """ & DataFolder & """ " & Arguments)
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Info.RedirectStandardError = True
        Return Process.Start(Info)
    End Function

    Private Shared Function FindRoot() As String
        Dim Folder As String = Path.GetDirectoryName(GetType(Db).Assembly.Location)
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
        Server.WaitForExit()
        Directory.Delete(DataFolder, True)
    End Sub
End Class

<CollectionDefinition("Db")>
Public Class DbCollection
    Implements ICollectionFixture(Of Db)
End Class

''' <summary>
''' Runs each step on the innermost modal window: a button text to click, "=text" typed into an input
''' box then OK, or an action on the window. Steps run from the message loop, so a step may open the
''' next modal window itself; every window met is recorded as "title: texts". A window still open
''' when no step is left is closed, and that or a failed step fails the test on Dispose.
''' </summary>
Public NotInheritable Class Dialogs
    Implements IDisposable
    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly Faults As New List(Of String)
    Private ReadOnly Queue As Queue(Of Object)
    Private WithEvents Tick As New Timer With {.Interval = 100}
    Private ReadOnly Busy As New HashSet(Of Form)

    Public Sub New(ByVal ParamArray Items() As Object)
        Queue = New Queue(Of Object)(Items)
        Tick.Start()
    End Sub

    Private Sub Tick_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Tick.Tick
        Dim Top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If Top Is Nothing OrElse Busy.Contains(Top) Then Return
        ' Mono's message box keeps its text in a field of its own.
        Shown.Add(Top.Text & ": " & String.Join(" ", AllControls(Top).Where(Function(c) TypeOf c Is Label OrElse TypeOf c Is TextBox).Select(Function(c) c.Text) _
            .Concat(Top.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(Top))))))
        Dim Item As Object = If(Queue.Count > 0, Queue.Dequeue(), Nothing)
        Busy.Add(Top)
        Top.BeginInvoke(New MethodInvoker(Sub() Run(Top, Item)))
    End Sub

    Private Sub Run(ByVal Window As Form, ByVal Item As Object)
        Try
            If Item Is Nothing Then
                Faults.Add("Left open: " & Window.Text)
                Window.Dispose()
            ElseIf TypeOf Item Is String Then
                Dim Answer As String = CStr(Item)
                If Answer.StartsWith("=") Then
                    AllControls(Window).OfType(Of TextBox)().First().Text = Answer.Substring(1)
                    Answer = "OK"
                End If
                AllControls(Window).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = Answer).PerformClick()
            Else
                CType(Item, [Delegate]).DynamicInvoke(Window)
            End If
        Catch ex As Exception
            Faults.Add("Step failed on " & Window.Text & ": " & ex.ToString())
        Finally
            Busy.Remove(Window)
        End Try
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return String.Join(vbLf, Shown)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Tick.Dispose()
        If Faults.Count > 0 Then Throw New Exception(String.Join(vbLf, Faults))
    End Sub
    Public Shared Function AllControls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>The grid of a spreadsheet control once it shows its sheet, which it catches up with from the message loop.</summary>
    Public Shared Function ShownGrid(ByVal Spread As Control) As DataGridView
        Dim Wait As Date = Now.AddMilliseconds(200)
        Do While Now < Wait
            Application.DoEvents()
        Loop
        Return Spread.Controls.OfType(Of DataGridView)().Single()
    End Function

    ''' <summary>The step that answers Mono's file dialog as a user does: the name typed into its box, then Open or Save.</summary>
    Public Shared Function PickFile(ByVal FileName As String) As Action(Of Form)
        Return Sub(Dialog As Form)
                   AllControls(Dialog).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                   AllControls(Dialog).OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub
    End Function
End Class
