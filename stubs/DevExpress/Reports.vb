' Stand-in for DevExpress XtraReports (the report object model and its layout files) and its
' XtraPrinting document and PrintControl viewer, written from this project's callers. It holds a
' report's bands, their controls and bindings, and its calculated fields, and reads and writes
' them as plain text lines:
'   /// <XRTypeInfo>
'   Connection=<connection string, kept as it was read>
'   Band=<band name, "Detail" repeats once per data row>
'   Label=<static text of a control in the band above>
'   Field=<table.column the control shows, e.g. Query.STAFStaffID>
'   CalculatedField=<table.name>=<DataColumn expression over that table>
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text

Namespace DevExpress.XtraReports.UI

    ''' <summary>
    ''' Imitates the DevExpress report classes: FromStream builds bands, controls and calculated
    ''' fields from the text layout. CreateDocument turns them and the DataSet's chosen table into
    ''' rows of strings in PrintingSystem, and a PrintControl given that PrintingSystem refills its
    ''' ListView on each DocumentChanged. Unlike DevExpress, there are no band subclasses such as
    ''' DetailBand and no pages; a band's kind is only its Text.
    ''' </summary>
    Public Class XRControl
        Inherits System.ComponentModel.Component

        ''' <summary>
        ''' Text is a Friend field here, whereas in DevExpress it is a public property of XRControl,
        ''' so code outside this assembly cannot read or set a label's text through this stub.
        ''' </summary>
        Friend Text As String = ""
        Public Property Tag As Object
        Public Property Visible As Boolean = True
        Public ReadOnly Property Controls As New XRControlCollection
        Public ReadOnly Property DataBindings As New Collection(Of XRBinding)
    End Class

    ''' <summary>A band's controls; a control added or removed raises Changed, so an open designer
    ''' shows the band as it now is.</summary>
    Public Class XRControlCollection
        Inherits Collection(Of XRControl)

        Friend Event Changed As EventHandler

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As XRControl)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class XRBinding
        Public Property DataMember As String
    End Class

    Public Class Band
        Inherits XRControl
    End Class

    Public Class CalculatedField
        Public Property Name As String
        Public Property DataMember As String
        Friend Expression As String
    End Class

    Public Class XtraReport
        Inherits XRControl

        Friend Const Marker As String = "/// <XRTypeInfo>"
        Friend ConnectionString As String
        Private ps As New DevExpress.XtraPrinting.PrintingSystem

        Public ReadOnly Property Bands As New Collection(Of Band)
        Public ReadOnly Property CalculatedFields As New Collection(Of CalculatedField)
        Public Property DataSource As Object
        Public Property DataMember As String = ""
        Public Property DataAdapter As Object

        Public ReadOnly Property PrintingSystem As DevExpress.XtraPrinting.PrintingSystem
            Get
                Return ps
            End Get
        End Property

        ''' <summary>Reads a layout written by SaveLayout (the whole stream, from its position).</summary>
        Public Shared Function FromStream(ByVal stream As Stream, ByVal loadState As Boolean) As XtraReport
            Dim lines() As String = New StreamReader(stream, Encoding.UTF8).ReadToEnd.Replace(vbCr, "").Split(CChar(vbLf))
            If lines(0) <> Marker Then Throw New InvalidDataException("Not a report layout: it does not begin with " & Marker)
            Dim r As New XtraReport
            For Each line As String In lines.Skip(1)
                If line.Trim = "" Then Continue For
                Dim eq As Integer = line.IndexOf("="c)
                Dim key As String = If(eq < 0, line, line.Substring(0, eq))
                Dim value As String = If(eq < 0, "", line.Substring(eq + 1))
                Select Case key
                    Case "Connection"
                        r.ConnectionString = value
                    Case "Band"
                        r.Bands.Add(New Band With {.Text = value})
                    Case "Label", "Field"
                        If r.Bands.Count = 0 Then Throw New InvalidDataException("Report layout: " & key & " before any Band")
                        Dim c As New XRControl
                        If key = "Label" Then c.Text = value Else c.DataBindings.Add(New XRBinding With {.DataMember = value})
                        r.Bands(r.Bands.Count - 1).Controls.Add(c)
                    Case "CalculatedField"
                        Dim sep As Integer = value.IndexOf("="c), dot As Integer = value.IndexOf("."c)
                        If sep < 0 OrElse dot < 0 OrElse dot > sep Then Throw New InvalidDataException("Report layout: bad line " & line)
                        r.CalculatedFields.Add(New CalculatedField With {.DataMember = value.Substring(0, dot), .Name = value.Substring(dot + 1, sep - dot - 1), .Expression = value.Substring(sep + 1)})
                    Case Else
                        Throw New InvalidDataException("Report layout: unknown line " & line)
                End Select
            Next
            Return r
        End Function

        ''' <summary>Writes the layout FromStream reads, leaving the stream open at its end.</summary>
        Public Sub SaveLayout(ByVal stream As Stream)
            Dim w As New StreamWriter(stream, New UTF8Encoding(False), 1024, True) With {.NewLine = vbCrLf}
            w.WriteLine(Marker)
            If ConnectionString IsNot Nothing Then w.WriteLine("Connection=" & ConnectionString)
            For Each b As Band In Bands
                w.WriteLine("Band=" & b.Text)
                For Each c As XRControl In b.Controls
                    If c.DataBindings.Count > 0 Then w.WriteLine("Field=" & c.DataBindings(0).DataMember) Else w.WriteLine("Label=" & c.Text)
                Next
            Next
            For Each cf As CalculatedField In CalculatedFields
                w.WriteLine("CalculatedField=" & cf.DataMember & "." & cf.Name & "=" & cf.Expression)
            Next
            w.Close()
        End Sub

        ''' <summary>The table the report reads: its DataMember in the DataSet, else the first.</summary>
        Friend Function DataTable() As DataTable
            Dim ds As DataSet = TryCast(DataSource, DataSet)
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return Nothing
            If ds.Tables.Contains(DataMember) Then Return ds.Tables(DataMember)
            Return ds.Tables(0)
        End Function

        ''' <summary>Fills PrintingSystem with one line per band, the Detail band once per row.</summary>
        Public Sub CreateDocument()
            Dim t As DataTable = DataTable()
            If t IsNot Nothing Then
                t = t.Copy()
                For Each cf As CalculatedField In CalculatedFields
                    If String.Equals(cf.DataMember, t.TableName, StringComparison.OrdinalIgnoreCase) AndAlso Not t.Columns.Contains(cf.Name) Then
                        ' Every calculated field becomes a String column whose expression uses
                        ' DataColumn syntax, whereas DevExpress gives a calculated field its own
                        ' FieldType and evaluates it in its criteria language.
                        t.Columns.Add(cf.Name, GetType(String), cf.Expression)
                    End If
                Next
            End If
            Dim lines As New List(Of String())
            For Each b As Band In Bands
                If Not b.Visible OrElse b.Controls.Count = 0 Then Continue For
                If b.Text = "Detail" Then
                    If t IsNot Nothing Then
                        For Each row As DataRow In t.Rows
                            lines.Add(b.Controls.Select(Function(c) Cell(c, row)).ToArray)
                        Next
                    End If
                Else
                    Dim first As DataRow = If(t IsNot Nothing AndAlso t.Rows.Count > 0, t.Rows(0), Nothing)
                    lines.Add(b.Controls.Select(Function(c) Cell(c, first)).ToArray)
                End If
            Next
            ps.SetDocument(lines)
        End Sub

        Private Shared Function Cell(ByVal c As XRControl, ByVal row As DataRow) As String
            If c.DataBindings.Count = 0 Then Return c.Text
            Dim column As String = c.DataBindings(0).DataMember
            column = column.Substring(column.IndexOf("."c) + 1)
            If row Is Nothing OrElse Not row.Table.Columns.Contains(column) Then Return ""
            Return row(column).ToString
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraPrinting

    ''' <summary>A report's document: its lines of cells, as CreateDocument made them.</summary>
    Public Class PrintingSystem
        Friend Lines As New List(Of String())
        Friend Event DocumentChanged As EventHandler

        Friend Sub SetDocument(ByVal newLines As List(Of String()))
            Lines = newLines
            RaiseEvent DocumentChanged(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraPrinting.Control

    ''' <summary>Shows a PrintingSystem's document as rows of cells.</summary>
    Public Class PrintControl
        Inherits System.Windows.Forms.UserControl

        Private ReadOnly list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .HeaderStyle = ColumnHeaderStyle.None, .BackColor = Color.White}
        Private ps As DevExpress.XtraPrinting.PrintingSystem

        ''' <summary>
        ''' IsMetric and TooltipFont are only stored, and nothing in this stub reads them, whereas
        ''' the DevExpress PrintControl uses them for its measurement units and its tooltips.
        ''' </summary>
        Public Property IsMetric As Boolean
        Public Property TooltipFont As Font

        Public Sub New()
            Controls.Add(list)
        End Sub

        Public Property PrintingSystem As DevExpress.XtraPrinting.PrintingSystem
            Get
                Return ps
            End Get
            Set(ByVal value As DevExpress.XtraPrinting.PrintingSystem)
                If ps IsNot Nothing Then RemoveHandler ps.DocumentChanged, AddressOf ShowDocument
                ps = value
                If ps IsNot Nothing Then AddHandler ps.DocumentChanged, AddressOf ShowDocument
                ShowDocument(Me, EventArgs.Empty)
            End Set
        End Property

        Private Sub ShowDocument(ByVal sender As Object, ByVal e As EventArgs)
            list.BeginUpdate()
            list.Items.Clear() : list.Columns.Clear()
            Dim lines As List(Of String()) = If(ps Is Nothing, New List(Of String()), ps.Lines)
            Dim count As Integer = If(lines.Count = 0, 0, lines.Max(Function(l) l.Length))
            For i As Integer = 0 To count - 1
                Dim col As Integer = i
                Dim width As Integer = lines.Max(Function(l) If(col < l.Length, TextRenderer.MeasureText(l(col), list.Font).Width, 0))
                list.Columns.Add("", width + 16)
            Next
            For Each l As String() In lines
                If l.Length > 0 Then list.Items.Add(New ListViewItem(l))
            Next
            list.EndUpdate()
        End Sub
    End Class

End Namespace
