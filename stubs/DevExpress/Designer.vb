' Stand-in for the DevExpress XtraReports end-user report designer (XRDesignForm, its MDI
' controller, bar and dock managers, command handlers and toolbox), written from this project's
' callers. One tab page per open report; each toolbar command and each report's closing goes
' first to the registered ICommandHandlers, and the designer acts itself only when none took it.
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports DevExpress.XtraBars
Imports DevExpress.XtraReports.UI

Namespace DevExpress.XtraReports.UserDesigner

    Public Enum ReportCommand
        NewReport
        OpenFile
        Close
        SaveFileAs
        SaveFile
        SaveAll
        Closing
        [Exit]
        ShowPreviewTab
        ShowHTMLViewTab
        ShowScriptsTab
        AddNewDataSource
        ShowWindowInterface
        ShowTabbedInterface
    End Enum

    Public Enum ReportState
        Opened
        Changed
        Saved
    End Enum

    Public Enum CommandVisibility
        All
        None
    End Enum

    Public Enum DesignDockPanelType
        FieldList
        PropertyGrid
        ReportExplorer
        ErrorList
    End Enum

    Public Interface ICommandHandler
        Sub HandleCommand(ByVal command As ReportCommand, ByVal args As Object(), ByRef handled As Boolean)
        Function CanHandleCommand(ByVal command As ReportCommand) As Boolean
    End Interface

    Public Class ReportCommandService
        Friend ReadOnly Handlers As New List(Of ICommandHandler)

        Public Sub AddCommandHandler(ByVal handler As ICommandHandler)
            If Not Handlers.Contains(handler) Then Handlers.Add(handler)
        End Sub
    End Class

    Public Delegate Sub DesignerLoadedEventHandler(ByVal sender As Object, ByVal e As DesignerLoadedEventArgs)

    Public Class DesignerLoadedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' In this stub it is typed IServiceProvider and set to the design panel; in DevExpress it
        ''' is the loaded report's IDesignerHost.
        ''' </summary>
        Public ReadOnly Property DesignerHost As IServiceProvider

        Friend Sub New(ByVal host As IServiceProvider)
            DesignerHost = host
        End Sub
    End Class

    Public Class DesignBarManager
        Friend ReadOnly Commands As New ReportCommandService
        Public ReadOnly Property Toolbar As Bar
        Public ReadOnly Property MainMenu As Bar
        Public ReadOnly Property StatusBar As Bar

        Friend Sub New(ByVal toolStrip As ToolStrip, ByVal menuStrip As ToolStrip, ByVal statusStrip As ToolStrip)
            Toolbar = New Bar(toolStrip) : MainMenu = New Bar(menuStrip) : StatusBar = New Bar(statusStrip)
        End Sub

        Public Sub RegisterCommandHandler(ByVal handler As ICommandHandler)
            Commands.AddCommandHandler(handler)
        End Sub
    End Class

    Public Class DesignMdiController
        Private ReadOnly form As XRDesignForm
        Public Event DesignPanelLoaded As DesignerLoadedEventHandler
        Public ReadOnly Property XtraTabbedMdiManager As DevExpress.XtraTabbedMdi.XtraTabbedMdiManager

        Friend Sub New(ByVal form As XRDesignForm, ByVal tabs As TabControl)
            Me.form = form
            XtraTabbedMdiManager = New DevExpress.XtraTabbedMdi.XtraTabbedMdiManager(tabs)
        End Sub

        ''' <summary>
        ''' A new report here gets ReportHeader and Detail bands, while the DevExpress designer's
        ''' blank report has TopMargin, Detail and BottomMargin bands.
        ''' </summary>
        Public Sub CreateNewReport()
            Dim r As New XtraReport
            r.Bands.Add(New Band With {.Text = "ReportHeader"})
            r.Bands.Add(New Band With {.Text = "Detail"})
            form.OpenReport(r)
        End Sub

        Public Sub OpenReport(ByVal report As XtraReport)
            form.OpenReport(report)
        End Sub

        Friend Sub Loaded(ByVal panel As XRDesignPanel)
            RaiseEvent DesignPanelLoaded(Me, New DesignerLoadedEventArgs(panel))
        End Sub
    End Class

    Public Class XRDesignDockManager
        Friend ReadOnly Panels As New Dictionary(Of DesignDockPanelType, DesignDockPanel)

        Default Public ReadOnly Property Item(ByVal type As DesignDockPanelType) As DesignDockPanel
            Get
                Return Panels(type)
            End Get
        End Property
    End Class

    Public Class DesignDockPanel
        Inherits Panel

        Private shown As DevExpress.XtraBars.Docking.DockVisibility

        Friend Sub New(ByVal title As String)
            Width = 170 : BorderStyle = BorderStyle.FixedSingle
            Controls.Add(New Label With {.Text = title, .Dock = DockStyle.Top, .Height = 18, .BackColor = SystemColors.ActiveCaption, .ForeColor = SystemColors.ActiveCaptionText})
        End Sub

        Friend Sub SetContent(ByVal c As System.Windows.Forms.Control)
            c.Dock = DockStyle.Fill
            Controls.Add(c) : c.BringToFront()
        End Sub

        Public Property Visibility As DevExpress.XtraBars.Docking.DockVisibility
            Get
                Return shown
            End Get
            Set(ByVal value As DevExpress.XtraBars.Docking.DockVisibility)
                shown = value
                Visible = (value = DevExpress.XtraBars.Docking.DockVisibility.Visible)
            End Set
        End Property
    End Class

    Public Class TreeViewDesignDockPanel
        Inherits DesignDockPanel

        Friend ReadOnly Tree As New TreeView

        Friend Sub New(ByVal title As String)
            MyBase.New(title)
            SetContent(Tree)
        End Sub

        Public Sub ExpandAll()
            Tree.ExpandAll()
        End Sub
    End Class

    ''' <summary>Lists the report's table, its columns and calculated fields; double-clicking one
    ''' adds a label bound to it in the Detail band.</summary>
    Public Class FieldListDockPanel
        Inherits TreeViewDesignDockPanel

        Friend Owner As XRDesignForm

        Public Sub New()
            MyBase.New("Field List")
            AddHandler Tree.NodeMouseDoubleClick, Sub(s, e) If Owner IsNot Nothing AndAlso TypeOf e.Node.Tag Is String Then Owner.AddField(CStr(e.Node.Tag))
        End Sub

        Friend Sub Fill(ByVal report As XtraReport)
            Tree.Nodes.Clear()
            Dim t As DataTable = If(report Is Nothing, Nothing, report.DataTable())
            If t Is Nothing Then Return
            Dim root As TreeNode = Tree.Nodes.Add(If(t.DataSet Is Nothing, "", t.DataSet.DataSetName))
            Dim table As TreeNode = root.Nodes.Add(t.TableName)
            For Each c As DataColumn In t.Columns
                table.Nodes.Add(c.ColumnName).Tag = t.TableName & "." & c.ColumnName
            Next
            For Each cf As CalculatedField In report.CalculatedFields
                If String.Equals(cf.DataMember, t.TableName, StringComparison.OrdinalIgnoreCase) Then table.Nodes.Add(cf.Name).Tag = cf.DataMember & "." & cf.Name
            Next
            root.Expand()
        End Sub
    End Class

    ''' <summary>
    ''' An empty titled panel in this stub, whereas the DevExpress panel shows the selected
    ''' control's properties.
    ''' </summary>
    Public Class PropertyGridDockPanel
        Inherits DesignDockPanel
        Public Sub New()
            MyBase.New("Properties")
        End Sub
    End Class

    ''' <summary>
    ''' An empty titled panel in this stub, whereas the DevExpress panel shows the report's bands
    ''' and controls as a tree.
    ''' </summary>
    Public Class ReportExplorerDockPanel
        Inherits DesignDockPanel
        Public Sub New()
            MyBase.New("Report Explorer")
        End Sub
    End Class

    ''' <summary>
    ''' An empty titled panel in this stub, whereas the DevExpress panel lists the report's errors.
    ''' </summary>
    Public Class ErrorListDockPanel
        Inherits DesignDockPanel
        Public Sub New()
            MyBase.New("Error List")
        End Sub
    End Class

    ''' <summary>One open report: shows its bands and their controls.</summary>
    Public Class XRDesignPanel
        Inherits Panel
        Implements IServiceProvider

        Private ReadOnly owner As XRDesignForm
        Friend ReadOnly Commands As New ReportCommandService
        Private ReadOnly hidden As New List(Of ReportCommand)
        Private ReadOnly surface As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True, .BackColor = Color.White}
        Private current As XtraReport

        Public Property ReportState As ReportState
        Public Property ShowComponentTray As Boolean = True

        Friend Sub New(ByVal owner As XRDesignForm)
            Me.owner = owner
            Dock = DockStyle.Fill
            Controls.Add(surface)
        End Sub

        Public ReadOnly Property Report As XtraReport
            Get
                Return current
            End Get
        End Property

        Public Sub OpenReport(ByVal report As XtraReport)
            current = report
            ReportState = ReportState.Opened
            For Each b As Band In report.Bands
                AddHandler b.Controls.Changed, Sub() If current Is report Then ShowReport()
            Next
            ShowReport()
            If owner.ActiveDesignPanel Is Me Then owner.FieldList.Fill(report)
        End Sub

        Public Sub SetCommandVisibility(ByVal command As ReportCommand, ByVal visibility As CommandVisibility)
            hidden.Remove(command)
            If visibility = CommandVisibility.None Then hidden.Add(command)
            owner.UpdateToolbar()
        End Sub

        Friend Function IsHidden(ByVal command As ReportCommand) As Boolean
            Return hidden.Contains(command)
        End Function

        ''' <summary>
        ''' Any other service type gives Nothing in this stub, whereas the DevExpress design panel
        ''' supplies the designer host's services, such as IDesignerHost and ISelectionService.
        ''' </summary>
        Public Shadows Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            If serviceType Is GetType(XRDesignPanel) Then Return Me
            If serviceType Is GetType(ReportCommandService) Then Return Commands
            If serviceType Is GetType(IToolboxService) Then Return owner.Toolbox
            Return Nothing
        End Function

        Friend Sub ShowReport()
            surface.SuspendLayout()
            surface.Controls.Clear()
            If current IsNot Nothing Then
                For Each b As Band In current.Bands
                    surface.Controls.Add(New Label With {.Text = b.Text, .Width = 560, .Height = 18, .BackColor = Color.Gainsboro})
                    Dim row As New FlowLayoutPanel With {.AutoSize = True, .MinimumSize = New Size(560, 28)}
                    For Each c As XRControl In b.Controls
                        row.Controls.Add(New Label With {.AutoSize = True, .BorderStyle = BorderStyle.FixedSingle, .Text = If(c.DataBindings.Count > 0, "[" & c.DataBindings(0).DataMember & "]", c.Text)})
                    Next
                    surface.Controls.Add(row)
                Next
            End If
            surface.ResumeLayout()
        End Sub
    End Class

    ''' <summary>The designer's tool list, shown in its Toolbox panel.</summary>
    Friend Class ToolboxService
        Implements IToolboxService

        Private ReadOnly items As New List(Of ToolboxItem)
        Private ReadOnly list As ListBox

        Friend Sub New(ByVal list As ListBox)
            Me.list = list
        End Sub

        Private Sub Show()
            list.Items.Clear()
            For Each i As ToolboxItem In items
                list.Items.Add(i.DisplayName)
            Next
        End Sub

        Public Sub AddToolboxItem(ByVal toolboxItem As ToolboxItem) Implements IToolboxService.AddToolboxItem
            items.Add(toolboxItem) : Show()
        End Sub

        Public Sub RemoveToolboxItem(ByVal toolboxItem As ToolboxItem) Implements IToolboxService.RemoveToolboxItem
            items.RemoveAll(Function(i) i Is toolboxItem) : Show()
        End Sub

        Public Function GetToolboxItems() As ToolboxItemCollection Implements IToolboxService.GetToolboxItems
            Return New ToolboxItemCollection(items.ToArray)
        End Function

        ' The rest of the interface: nothing in this project calls it.
        Public Function GetToolboxItems(ByVal host As IDesignerHost) As ToolboxItemCollection Implements IToolboxService.GetToolboxItems
            ' In this stub each of these members throws NotSupportedException, whereas the
            ' DevExpress toolbox service implements the whole IToolboxService, categories and
            ' selection included.
            Throw New NotSupportedException
        End Function
        Public Function GetToolboxItems(ByVal category As String) As ToolboxItemCollection Implements IToolboxService.GetToolboxItems
            Throw New NotSupportedException
        End Function
        Public Function GetToolboxItems(ByVal category As String, ByVal host As IDesignerHost) As ToolboxItemCollection Implements IToolboxService.GetToolboxItems
            Throw New NotSupportedException
        End Function
        Public Sub AddToolboxItem(ByVal toolboxItem As ToolboxItem, ByVal category As String) Implements IToolboxService.AddToolboxItem
            Throw New NotSupportedException
        End Sub
        Public Sub RemoveToolboxItem(ByVal toolboxItem As ToolboxItem, ByVal category As String) Implements IToolboxService.RemoveToolboxItem
            Throw New NotSupportedException
        End Sub
        Public Sub AddLinkedToolboxItem(ByVal toolboxItem As ToolboxItem, ByVal host As IDesignerHost) Implements IToolboxService.AddLinkedToolboxItem
            Throw New NotSupportedException
        End Sub
        Public Sub AddLinkedToolboxItem(ByVal toolboxItem As ToolboxItem, ByVal category As String, ByVal host As IDesignerHost) Implements IToolboxService.AddLinkedToolboxItem
            Throw New NotSupportedException
        End Sub
        Public Sub AddCreator(ByVal creator As ToolboxItemCreatorCallback, ByVal format As String) Implements IToolboxService.AddCreator
            Throw New NotSupportedException
        End Sub
        Public Sub AddCreator(ByVal creator As ToolboxItemCreatorCallback, ByVal format As String, ByVal host As IDesignerHost) Implements IToolboxService.AddCreator
            Throw New NotSupportedException
        End Sub
        Public Sub RemoveCreator(ByVal format As String) Implements IToolboxService.RemoveCreator
            Throw New NotSupportedException
        End Sub
        Public Sub RemoveCreator(ByVal format As String, ByVal host As IDesignerHost) Implements IToolboxService.RemoveCreator
            Throw New NotSupportedException
        End Sub
        Public Function DeserializeToolboxItem(ByVal serializedObject As Object) As ToolboxItem Implements IToolboxService.DeserializeToolboxItem
            Throw New NotSupportedException
        End Function
        Public Function DeserializeToolboxItem(ByVal serializedObject As Object, ByVal host As IDesignerHost) As ToolboxItem Implements IToolboxService.DeserializeToolboxItem
            Throw New NotSupportedException
        End Function
        Public Function SerializeToolboxItem(ByVal toolboxItem As ToolboxItem) As Object Implements IToolboxService.SerializeToolboxItem
            Throw New NotSupportedException
        End Function
        Public Function IsSupported(ByVal serializedObject As Object, ByVal host As IDesignerHost) As Boolean Implements IToolboxService.IsSupported
            Throw New NotSupportedException
        End Function
        Public Function IsSupported(ByVal serializedObject As Object, ByVal filterAttributes As ICollection) As Boolean Implements IToolboxService.IsSupported
            Throw New NotSupportedException
        End Function
        Public Function IsToolboxItem(ByVal serializedObject As Object) As Boolean Implements IToolboxService.IsToolboxItem
            Throw New NotSupportedException
        End Function
        Public Function IsToolboxItem(ByVal serializedObject As Object, ByVal host As IDesignerHost) As Boolean Implements IToolboxService.IsToolboxItem
            Throw New NotSupportedException
        End Function
        Public Function GetSelectedToolboxItem() As ToolboxItem Implements IToolboxService.GetSelectedToolboxItem
            Throw New NotSupportedException
        End Function
        Public Function GetSelectedToolboxItem(ByVal host As IDesignerHost) As ToolboxItem Implements IToolboxService.GetSelectedToolboxItem
            Throw New NotSupportedException
        End Function
        Public Sub SetSelectedToolboxItem(ByVal toolboxItem As ToolboxItem) Implements IToolboxService.SetSelectedToolboxItem
            Throw New NotSupportedException
        End Sub
        Public Sub SelectedToolboxItemUsed() Implements IToolboxService.SelectedToolboxItemUsed
            Throw New NotSupportedException
        End Sub
        Public Function SetCursor() As Boolean Implements IToolboxService.SetCursor
            Throw New NotSupportedException
        End Function
        Public Sub Refresh() Implements IToolboxService.Refresh
            Throw New NotSupportedException
        End Sub
        Public ReadOnly Property CategoryNames As CategoryNameCollection Implements IToolboxService.CategoryNames
            Get
                Throw New NotSupportedException
            End Get
        End Property
        Public Property SelectedCategory As String Implements IToolboxService.SelectedCategory
            Get
                Throw New NotSupportedException
            End Get
            Set(ByVal value As String)
                Throw New NotSupportedException
            End Set
        End Property
    End Class

    Public Class XRDesignForm
        Inherits Form

        Private ReadOnly tabs As New TabControl With {.Dock = DockStyle.Fill}
        Private ReadOnly toolbarStrip As New ToolStrip
        Private lastActive As XRDesignPanel
        Private loading As Boolean
        Friend ReadOnly Toolbox As ToolboxService
        Friend ReadOnly FieldList As New FieldListDockPanel With {.Dock = DockStyle.Right}

        Public ReadOnly Property DesignMdiController As DesignMdiController
        Public ReadOnly Property DesignBarManager As DesignBarManager
        Public ReadOnly Property DesignDockManager As New XRDesignDockManager

        Public Sub New()
            Text = "Report Designer" : Size = New Size(1000, 640)
            DesignMdiController = New DesignMdiController(Me, tabs)
            FieldList.Owner = Me
            Dim tools As New ListBox
            Toolbox = New ToolboxService(tools)
            For Each name As String In {"Label", "Check Box", "Rich Text", "Picture Box", "Panel", "Table", "Line", "Shape", "Bar Code", "Zip Code", "Chart", "Pivot Grid", "Page Info", "Page Break", "Cross-band Line", "Cross-band Box", "Subreport"}
                Toolbox.AddToolboxItem(New ToolboxItem With {.DisplayName = name})
            Next
            Dim toolboxPanel As New DesignDockPanel("Toolbox") With {.Dock = DockStyle.Left, .Width = 120}
            toolboxPanel.SetContent(tools)

            Dim menu As New MenuStrip, file As New ToolStripMenuItem("File"), status As New StatusStrip
            For Each c As KeyValuePair(Of String, ReportCommand) In {
                    New KeyValuePair(Of String, ReportCommand)("New Report", ReportCommand.NewReport),
                    New KeyValuePair(Of String, ReportCommand)("Open...", ReportCommand.OpenFile),
                    New KeyValuePair(Of String, ReportCommand)("Close Report", ReportCommand.Close),
                    New KeyValuePair(Of String, ReportCommand)("Save As...", ReportCommand.SaveFileAs),
                    New KeyValuePair(Of String, ReportCommand)("Save", ReportCommand.SaveFile)}
                Dim command As ReportCommand = c.Value
                toolbarStrip.Items.Add(c.Key, Nothing, Sub() RunCommand(command)).Tag = command
                ' Menu items get no Tag and no BarItemLink, so SetCommandVisibility hides a
                ' command only on the toolbar here; DevExpress hides it in the designer's menus as
                ' well.
                file.DropDownItems.Add(c.Key, Nothing, Sub() RunCommand(command))
            Next
            menu.Items.Add(file)
            status.Items.Add(New ToolStripStatusLabel("Ready"))
            DesignBarManager = New DesignBarManager(toolbarStrip, menu, status)

            DesignDockManager.Panels(DesignDockPanelType.FieldList) = FieldList
            DesignDockManager.Panels(DesignDockPanelType.PropertyGrid) = New PropertyGridDockPanel With {.Dock = DockStyle.Right}
            DesignDockManager.Panels(DesignDockPanelType.ReportExplorer) = New ReportExplorerDockPanel With {.Dock = DockStyle.Right}
            DesignDockManager.Panels(DesignDockPanelType.ErrorList) = New ErrorListDockPanel With {.Dock = DockStyle.Bottom, .Height = 90}

            Controls.Add(tabs)
            For Each p As DesignDockPanel In DesignDockManager.Panels.Values
                Controls.Add(p)
            Next
            Controls.AddRange(New System.Windows.Forms.Control() {toolboxPanel, status, toolbarStrip, menu})
            AddHandler tabs.SelectedIndexChanged, Sub() If Not loading Then PanelActivated()
        End Sub

        Public ReadOnly Property ActiveDesignPanel As XRDesignPanel
            Get
                If tabs.SelectedTab Is Nothing Then Return Nothing
                Return CType(tabs.SelectedTab.Controls(0), XRDesignPanel)
            End Get
        End Property

        ''' <summary>Opens the report in a new tab page and makes it the active one.</summary>
        Public Sub OpenReport(ByVal report As XtraReport)
            Dim page As New TabPage("Report" & (tabs.TabPages.Count + 1))
            Dim panel As New XRDesignPanel(Me)
            page.Controls.Add(panel)
            loading = True
            tabs.TabPages.Add(page)
            tabs.SelectedTab = page
            loading = False
            panel.OpenReport(report)
            DesignMdiController.Loaded(panel)
            PanelActivated()
        End Sub

        Private Sub PanelActivated()
            Dim panel As XRDesignPanel = ActiveDesignPanel
            UpdateToolbar()
            If panel Is lastActive Then Return
            lastActive = panel
            FieldList.Fill(If(panel Is Nothing, Nothing, panel.Report))
            If panel IsNot Nothing Then OnMdiChildActivate(EventArgs.Empty)
        End Sub

        Friend Sub UpdateToolbar()
            Dim panel As XRDesignPanel = ActiveDesignPanel
            For Each link As BarItemLink In DesignBarManager.Toolbar.ItemLinks
                link.Hidden = panel IsNot Nothing AndAlso panel.IsHidden(CType(link.Item.Tag, ReportCommand))
                link.Apply()
            Next
        End Sub

        ''' <summary>Offers the command to the active report's handlers, then to the bar manager's;
        ''' the first that handles it ends it. Otherwise the designer's own action runs.</summary>
        Friend Sub RunCommand(ByVal command As ReportCommand)
            Dim handlers As New List(Of ICommandHandler)
            If ActiveDesignPanel IsNot Nothing Then handlers.AddRange(ActiveDesignPanel.Commands.Handlers)
            handlers.AddRange(DesignBarManager.Commands.Handlers)
            For Each h As ICommandHandler In handlers.Distinct().ToList
                If h.CanHandleCommand(command) Then
                    Dim handled As Boolean = False
                    h.HandleCommand(command, New Object() {}, handled)
                    If handled Then Return
                End If
            Next
            ' Only NewReport and Close have a default action in this stub. An unhandled OpenFile,
            ' SaveFile or SaveFileAs does nothing here, whereas the DevExpress designer shows its
            ' open or save dialog.
            Select Case command
                Case ReportCommand.NewReport
                    DesignMdiController.CreateNewReport()
                Case ReportCommand.Close
                    CloseReport()
            End Select
        End Sub

        ''' <summary>Sends Closing for the active report, then removes its page.</summary>
        Private Sub CloseReport()
            Dim page As TabPage = tabs.SelectedTab
            If page Is Nothing Then Return
            RunCommand(ReportCommand.Closing)
            tabs.TabPages.Remove(page)
            page.Dispose()
            PanelActivated()
        End Sub

        Friend Sub AddField(ByVal member As String)
            Dim panel As XRDesignPanel = ActiveDesignPanel
            If panel Is Nothing OrElse panel.Report Is Nothing Then Return
            Dim detail As Band = panel.Report.Bands.FirstOrDefault(Function(b) b.Text = "Detail")
            If detail Is Nothing Then
                detail = New Band With {.Text = "Detail"}
                panel.Report.Bands.Add(detail)
            End If
            Dim c As New XRControl
            c.DataBindings.Add(New XRBinding With {.DataMember = member})
            detail.Controls.Add(c)
            panel.ReportState = ReportState.Changed
            panel.ShowReport()
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            ' Closes every report without asking, whereas the DevExpress designer asks whether to
            ' save a changed report and can cancel the form's closing.
            While tabs.TabPages.Count > 0
                tabs.SelectedIndex = tabs.TabPages.Count - 1
                CloseReport()
            End While
            MyBase.OnFormClosing(e)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTabbedMdi

    Public Class XtraTabbedMdiManager
        Private ReadOnly tabs As TabControl

        Friend Sub New(ByVal tabs As TabControl)
            Me.tabs = tabs
        End Sub

        Public ReadOnly Property Pages As TabControl.TabPageCollection
            Get
                Return tabs.TabPages
            End Get
        End Property

        Public ReadOnly Property SelectedPage As TabPage
            Get
                Return tabs.SelectedTab
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraBars

    Public Class Bar
        Private ReadOnly strip As ToolStrip

        Public ReadOnly Property ItemLinks As New List(Of BarItemLink)

        Friend Sub New(ByVal strip As ToolStrip)
            Me.strip = strip
            For Each item As ToolStripItem In strip.Items
                ItemLinks.Add(New BarItemLink(item))
            Next
        End Sub

        Public Property Visible As Boolean
            Get
                Return strip.Visible
            End Get
            Set(ByVal value As Boolean)
                strip.Visible = value
            End Set
        End Property
    End Class

    Public Class BarItemLink
        Friend ReadOnly Item As ToolStripItem
        Friend Hidden As Boolean
        Private shown As Boolean = True

        Friend Sub New(ByVal item As ToolStripItem)
            Me.Item = item
        End Sub

        Public Property Visible As Boolean
            Get
                Return shown
            End Get
            Set(ByVal value As Boolean)
                shown = value
                Apply()
            End Set
        End Property

        Public Property Caption As String
            Get
                Return Item.Text
            End Get
            Set(ByVal value As String)
                Item.Text = value
            End Set
        End Property

        Friend Sub Apply()
            Item.Visible = shown AndAlso Not Hidden
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraBars.Docking

    ''' <summary>
    ''' There are only two states here; the DevExpress DockVisibility also has AutoHide.
    ''' </summary>
    Public Enum DockVisibility
        Visible
        Hidden
    End Enum

End Namespace
