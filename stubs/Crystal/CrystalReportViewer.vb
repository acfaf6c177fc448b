' Stands in for Crystal Reports (the Windows Forms report viewer), written from this project's
' callers. It shows the report's text, placeholders filled from ParameterFieldInfo, and each
' table's logon in a read-only text box.

Namespace CrystalDecisions.Windows.Forms

  Public Class CrystalReportViewer
    Inherits UserControl

    Private ReadOnly txtReport As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
      .WordWrap = False, .Dock = DockStyle.Fill, .BackColor = Color.White, .Font = New Font(FontFamily.GenericMonospace, 10)}
    Private mReportSource As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Private mParameterFieldInfo As CrystalDecisions.Shared.ParameterFields

    Public Property ActiveViewIndex As Integer
    Public Property DisplayGroupTree As Boolean
    Public Property SelectionFormula As String = ""
    Public Property ViewTimeSelectionFormula As String = ""

    Public Sub New()
      Controls.Add(txtReport)
      ' Drops land on the text box; they are raised as the viewer's own events.
      AddHandler txtReport.DragEnter, Sub(sender, e) OnDragEnter(e)
      AddHandler txtReport.DragDrop, Sub(sender, e) OnDragDrop(e)
    End Sub

    Public Overrides Property AllowDrop As Boolean
      Get
        Return MyBase.AllowDrop
      End Get
      Set(value As Boolean)
        MyBase.AllowDrop = value
        txtReport.AllowDrop = value
      End Set
    End Property

    Public Property ReportSource As CrystalDecisions.CrystalReports.Engine.ReportDocument
      Get
        Return mReportSource
      End Get
      Set(value As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        mReportSource = value
        ShowReport()
      End Set
    End Property

    Public Property ParameterFieldInfo As CrystalDecisions.Shared.ParameterFields
      Get
        Return mParameterFieldInfo
      End Get
      Set(value As CrystalDecisions.Shared.ParameterFields)
        mParameterFieldInfo = value
        ShowReport()
      End Set
    End Property

    ''' <summary>1 fits the page width and 2 the whole page (the text keeps its size); any other level
    ''' is a percentage of the text size.</summary>
    Public Sub Zoom(ZoomLevel As Integer)
      Dim sngSize As Single = If(ZoomLevel = 1 OrElse ZoomLevel = 2, 10, 10 * ZoomLevel / 100)
      txtReport.Font = New Font(FontFamily.GenericMonospace, Math.Max(sngSize, 1))
      ' Mono gives the box a one-line height on a font change; docking restores its size.
      PerformLayout()
    End Sub

    Private Sub ShowReport()
      txtReport.Text = If(mReportSource Is Nothing, "", mReportSource.Render(mParameterFieldInfo))
      txtReport.Select(0, 0)
    End Sub

  End Class

End Namespace
