Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Microsoft.Practices.EnterpriseLibrary.Validation

Namespace TALMEBEX.Infrastructure.Interface

    Public Class EventArgs(Of T)
        Inherits System.EventArgs

        Public Sub New()
        End Sub

        Public Sub New(ByVal data As T)
            Me.Data = data
        End Sub

        Public Property Data() As T
    End Class

    Public Interface IUnitAccess
        ReadOnly Property CanAdd() As Boolean
        ReadOnly Property CanEdit() As Boolean
        ReadOnly Property CanDelete() As Boolean
    End Interface

    ''' <summary>A validation result whose message is an error number, with the values for its text.</summary>
    Public Class WICValidationResult
        Inherits ValidationResult

        Public Sub New(ByVal errorNumber As Integer, ByVal target As Object, ByVal key As String, ByVal ParamArray parameters() As Object)
            MyBase.New(errorNumber.ToString(), target, key)
            Me.Parameters = parameters
        End Sub

        Public ReadOnly Property Parameters() As Object()
    End Class

    Public MustInherit Class WorkItemController
        <ServiceDependency()> _
        Public Property WorkItem() As WorkItem

        Public Overridable Sub Run()
        End Sub

        ''' <summary>Builds a new view in this WorkItem and shows it in the named workspace.</summary>
        Protected Function ShowViewInWorkspace(Of TView)(ByVal workspaceName As String) As TView
            Dim view As TView = WorkItem.SmartParts.AddNew(Of TView)()
            WorkItem.Workspaces(workspaceName).Show(view)
            Return view
        End Function
    End Class

    ''' <summary>A WorkItem that builds its controller as soon as it is built up.</summary>
    Public Class ControlledWorkItem(Of TController As WorkItemController)
        Inherits WorkItem
        Private _controller As TController

        Public ReadOnly Property Controller() As TController
            Get
                Return _controller
            End Get
        End Property

        Protected Overrides Sub OnBuiltUp()
            _controller = Items.AddNew(Of TController)()
        End Sub
    End Class

    ''' <summary>
    ''' Base of the views' presenters. The save task is a shell button published on the "AddTask"
    ''' topic; the status line is set through the "StatusUpdate" topic.
    ''' </summary>
    Public MustInherit Class Presenter(Of TView)
        Implements IDisposable
        Private _saveTask As ToolStripButton

        Public Property View() As TView

        <ServiceDependency()> _
        Public Property WorkItem() As WorkItem

        Public Overridable Sub OnViewReady()
        End Sub

        Protected MustOverride Function Save() As Boolean

        Protected Overridable Sub EndSave(ByVal isDone As Boolean)
            If _saveTask IsNot Nothing Then _saveTask.Enabled = True
        End Sub

        Protected Overridable Sub PrepareToClose()
        End Sub

        Protected Sub AddSaveTask(ByVal name As String, ByVal text As String)
            _saveTask = New ToolStripButton(text)
            _saveTask.Name = name
            AddHandler _saveTask.Click, AddressOf OnSaveTaskClick
            FireTopic("AddTask", New EventArgs(Of ToolStripItem)(_saveTask))
        End Sub

        Protected Sub RemoveSaveTask()
            If _saveTask Is Nothing Then Return
            FireTopic("RemoveTask", New EventArgs(Of ToolStripItem)(_saveTask))
            _saveTask = Nothing
        End Sub

        Private Sub OnSaveTaskClick(ByVal sender As Object, ByVal e As System.EventArgs)
            _saveTask.Enabled = False
            EndSave(Save())
        End Sub

        Protected Sub ShowSystemMessage()
            FireTopic("StatusUpdate", New EventArgs(Of String)("Ready"))
        End Sub

        Protected Sub RemoveSystemMessage()
            FireTopic("StatusUpdate", New EventArgs(Of String)(String.Empty))
        End Sub

        ''' <summary>Takes the view out of the workspace that shows it.</summary>
        Public Sub CloseView()
            PrepareToClose()
            For Each workspace As IWorkspace In WorkItem.RootWorkItem.Workspaces
                workspace.Close(View)
            Next
        End Sub

        ''' <summary>Unhooks the presenter from its WorkItem's event topics.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            WorkItem.Items.Remove(Me)
        End Sub

        Private Sub FireTopic(ByVal topic As String, ByVal e As System.EventArgs)
            WorkItem.RootWorkItem.EventTopics(topic).Fire(Me, e, Nothing, PublicationScope.Global)
        End Sub
    End Class

End Namespace
