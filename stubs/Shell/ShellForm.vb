' Stand-in for the shell (host program) that loads this module: a main window with the
' navigation tree, the "MainWorkspace" panel, the task tool strip, the message list and the
' status line, wired to the module through the root WorkItem's services and event topics.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Microsoft.Practices.ObjectBuilder
Imports TALMEBEX.CacheConfigController.Interface.Services
Imports TALMEBEX.CodeController.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.FoodManagement.ChangeFoodRule
Imports TALMEBEX.FoodManagement.FoodManagementProxyService
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.SecurityController.Interface.Services
Imports TALMEBEX.Stubs
Imports TALMEBEX.SystemParameterController.Interface.Services

Namespace TALMEBEX.Shell

    Public Class ShellForm
        Inherits Form
        Private ReadOnly tvNavigation As New TreeView()
        Private ReadOnly tsTasks As New ToolStrip()
        Private ReadOnly pnlWorkspace As New Panel()
        Private ReadOnly lstMessages As New ListBox()
        Private ReadOnly lblStatus As New ToolStripStatusLabel()

        Public ReadOnly Property RootWorkItem() As WorkItem

        <STAThread()> _
        Public Shared Sub Main()
            Application.EnableVisualStyles()
            Application.Run(Start(SampleData.Current))
        End Sub

        ''' <summary>
        ''' Builds the root WorkItem with the stand-in services, the shell window in it, and loads
        ''' the module the way the Composite UI Application Block does.
        ''' </summary>
        Public Shared Function Start(ByVal data As SampleData) As ShellForm
            Dim root As New WorkItem()
            Dim foodRules As New FoodRuleService(data)
            root.Services.Add(Of ILoginService)(New LoginService(data))
            root.Services.Add(Of ICodeService)(New CodeService(data))
            root.Services.Add(Of ISystemParameterService)(New SystemParameterService(data))
            root.Services.Add(Of IErrorMessageService)(New ErrorMessageService(data))
            root.Services.Add(Of IFoodRuleService)(foodRules)
            root.Services.Add(Of ICacheConfigService)(New CacheConfigService(foodRules))
            root.Services.Add(Of ISecurityService)(New SecurityService(data))
            root.Services.Add(Of IFoodManagementProxyService)(New FoodManagementBackEnd(data))
            root.Services.Add(Of IEntityTranslatorService)(New EntityTranslatorService())
            Dim shell As ShellForm = root.Items.AddNew(Of ShellForm)()
            CType(root.BuildNew(GetType(ModuleInitializer)), ModuleInit).Load()
            Return shell
        End Function

        <InjectionConstructor()> _
        Public Sub New(<ServiceDependency()> ByVal rootWorkItem As WorkItem)
            Me.RootWorkItem = rootWorkItem
            Text = "Food Management"
            ClientSize = New Size(1270, 775)
            tvNavigation.SetBounds(0, 25, 200, 725)
            tvNavigation.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
            tvNavigation.Nodes.Add("nodeFoodManagement", "Food Management").Nodes.Add("nodeChangeFoodRule", "Change Food Rule")
            tvNavigation.ExpandAll()
            AddHandler tvNavigation.NodeMouseClick, AddressOf OnNodeClick
            tsTasks.Items.Add("&Close", Nothing, AddressOf OnCloseClick)
            pnlWorkspace.SetBounds(205, 30, 1060, 620)
            lstMessages.SetBounds(205, 655, 1060, 95)
            lstMessages.ForeColor = Color.DarkRed
            Dim ssStatus As New StatusStrip()
            ssStatus.Items.Add(lblStatus)
            Controls.AddRange(New Control() {pnlWorkspace, lstMessages, tvNavigation, tsTasks, ssStatus})
            rootWorkItem.Workspaces.Add(New PanelWorkspace(pnlWorkspace), "MainWorkspace")
        End Sub

        ''' <summary>Leaves the open screen (it may refuse), then raises the node's topic.</summary>
        Private Sub OnNodeClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs)
            If e.Node.Nodes.Count > 0 OrElse Not FireClose("CloseYourView") Then Return
            RootWorkItem.EventTopics(e.Node.Name).Fire(Me, System.EventArgs.Empty, Nothing, PublicationScope.Global)
        End Sub

        Private Sub OnCloseClick(ByVal sender As Object, ByVal e As System.EventArgs)
            FireClose("CloseYourView")
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            e.Cancel = Not FireClose("Close")
            MyBase.OnFormClosing(e)
        End Sub

        ''' <summary>Asks the open screen to close; returns whether it did (True when none is open).</summary>
        Private Function FireClose(ByVal topic As String) As Boolean
            Dim args As New EventArgs(Of Boolean)(True)
            RootWorkItem.EventTopics(topic).Fire(Me, args, Nothing, PublicationScope.Global)
            Return args.Data
        End Function

        <EventSubscription("ShowMessages")> _
        Public Sub OnShowMessages(ByVal sender As Object, ByVal e As EventArgs(Of ClientList(Of cErrorMessage)))
            lstMessages.Items.Clear()
            For Each message As cErrorMessage In e.Data
                lstMessages.Items.Add(message.PublicErrorDc)
            Next
        End Sub

        <EventSubscription("StatusUpdate")> _
        Public Sub OnStatusUpdate(ByVal sender As Object, ByVal e As EventArgs(Of String))
            lblStatus.Text = e.Data
            Refresh()
        End Sub

        <EventSubscription("AddTask")> _
        Public Sub OnAddTask(ByVal sender As Object, ByVal e As EventArgs(Of ToolStripItem))
            tsTasks.Items.Add(e.Data)
        End Sub

        <EventSubscription("RemoveTask")> _
        Public Sub OnRemoveTask(ByVal sender As Object, ByVal e As EventArgs(Of ToolStripItem))
            tsTasks.Items.Remove(e.Data)
        End Sub

        <EventSubscription("Select Treenode By Name")> _
        Public Sub OnSelectTreeNodeByName(ByVal sender As Object, ByVal e As EventArgs(Of String))
            tvNavigation.SelectedNode = tvNavigation.Nodes.Find(e.Data, True).FirstOrDefault()
        End Sub

        ''' <summary>The "MainWorkspace": shows one screen at a time, filling the panel.</summary>
        Private Class PanelWorkspace
            Implements IWorkspace
            Private ReadOnly _panel As Panel

            Public Sub New(ByVal panel As Panel)
                _panel = panel
            End Sub

            Public Sub Show(ByVal smartPart As Object) Implements IWorkspace.Show
                Dim view As Control = CType(smartPart, Control)
                If TypeOf view Is Form Then CType(view, Form).FormBorderStyle = FormBorderStyle.None
                view.Dock = DockStyle.Fill
                _panel.Controls.Add(view)
                view.Show()
            End Sub

            Public Sub Close(ByVal smartPart As Object) Implements IWorkspace.Close
                _panel.Controls.Remove(CType(smartPart, Control))
            End Sub
        End Class
    End Class

End Namespace
