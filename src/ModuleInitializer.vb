#Region " Imports "

Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.ObjectBuilder
Imports TALMEBEX.Infrastructure.Interface
#End Region

''' <summary>
''' Module entry point. ObjectBuilder creates it and injects the root work item.
''' </summary>
Public Class ModuleInitializer
    Inherits ModuleInit

#Region " Constructors "

    ''' <summary>
    ''' Marks this as the constructor ObjectBuilder uses, supplying the root WorkItem as a
    ''' service dependency.
    ''' </summary>
    <InjectionConstructor()> _
    Public Sub New(<ServiceDependency()> ByVal rootWorkItem As WorkItem)
        MyBase.New()

        _rootWorkItem = rootWorkItem
    End Sub
#End Region

#Region " Public Methods "

    Public Overrides Sub Load()
        MyBase.Load()

        ' Add a controller work item for this module. The add method
        ' will call a build up on the new work items so the ObjectBuilder will take
        ' care of IoC for the work item. We have only one controller, so we don't need
        ' to check to see if the work item exists (we aren't going to run more than
        ' once).
        Dim wi As ControlledWorkItem(Of ModuleController) = _rootWorkItem.WorkItems.AddNew(Of ControlledWorkItem(Of ModuleController))()

        ' Run comes after AddNew so the controller's dependencies and event subscriptions are
        ' already wired.
        wi.Controller.Run()
    End Sub
#End Region

#Region " Private Members "
    Private _rootWorkItem As WorkItem
#End Region

End Class ' ModuleInitializer
