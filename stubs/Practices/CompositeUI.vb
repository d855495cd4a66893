' Stand-in for the Composite UI Application Block (CompositeUI and ObjectBuilder): the WorkItem
' container with its services, managed objects, workspaces and event topics, and the building of
' objects (constructor and property injection, CreateNew, event subscriptions and publications).
Imports System.Reflection
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Microsoft.Practices.ObjectBuilder

Namespace Microsoft.Practices.CompositeUI

    ''' <summary>
    ''' This attribute has no Type or Required setting, unlike the CompositeUI one. So in this stub
    ''' BuildUp always resolves the property's declared type, and a missing service always throws.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Parameter Or AttributeTargets.Property)> _
    Public Class ServiceDependencyAttribute
        Inherits Attribute
    End Class

    Public MustInherit Class ModuleInit
        ''' <summary>
        ''' In this stub ModuleInit offers only Load; CompositeUI's ModuleInit also has an
        ''' overridable AddServices.
        ''' </summary>
        Public Overridable Sub Load()
        End Sub
    End Class

    Public Interface IWorkspace
        Sub Show(ByVal smartPart As Object)
        Sub Close(ByVal smartPart As Object)
    End Interface

    Public Class WorkItem
        Private _parent As WorkItem
        Private ReadOnly _topics As New EventTopicCollection()

        Public Sub New()
            Services = New ServiceCollection(Me)
            Items = New ManagedObjectCollection(Of Object)(Me)
            SmartParts = New ManagedObjectCollection(Of Object)(Me)
            WorkItems = New ManagedObjectCollection(Of WorkItem)(Me)
            Workspaces = New WorkspaceCollection(Me)
        End Sub

        Public ReadOnly Property Parent() As WorkItem
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property RootWorkItem() As WorkItem
            Get
                If _parent Is Nothing Then Return Me
                Return _parent.RootWorkItem
            End Get
        End Property

        Public ReadOnly Property Services() As ServiceCollection
        Public ReadOnly Property Items() As ManagedObjectCollection(Of Object)
        Public ReadOnly Property SmartParts() As ManagedObjectCollection(Of Object)
        Public ReadOnly Property WorkItems() As ManagedObjectCollection(Of WorkItem)
        Public ReadOnly Property Workspaces() As WorkspaceCollection

        ''' <summary>One broker for the whole tree: every topic is global.</summary>
        Public ReadOnly Property EventTopics() As EventTopicCollection
            Get
                Return RootWorkItem._topics
            End Get
        End Property

        ''' <summary>Runs once this WorkItem has been built up inside its parent.</summary>
        Protected Overridable Sub OnBuiltUp()
        End Sub

        ''' <summary>Creates an object of the given type and builds it up in this WorkItem.</summary>
        Public Function BuildNew(ByVal type As Type) As Object
            Dim ctor As ConstructorInfo = Nothing
            For Each candidate As ConstructorInfo In type.GetConstructors()
                If candidate.IsDefined(GetType(InjectionConstructorAttribute), False) Then ctor = candidate
            Next
            If ctor Is Nothing Then ctor = type.GetConstructor(Type.EmptyTypes)
            If ctor Is Nothing Then ctor = type.GetConstructors()(0)
            Dim args As New List(Of Object)
            For Each param As ParameterInfo In ctor.GetParameters()
                args.Add(Resolve(param.ParameterType))
            Next
            Dim instance As Object = ctor.Invoke(args.ToArray())
            Dim child As WorkItem = TryCast(instance, WorkItem)
            If child IsNot Nothing Then child._parent = Me
            BuildUp(instance)
            If child IsNot Nothing Then child.OnBuiltUp()
            Return instance
        End Function

        ''' <summary>Injects the properties of an existing object and joins it to the event topics.</summary>
        Public Sub BuildUp(ByVal instance As Object)
            Dim type As Type = instance.GetType()
            For Each prop As PropertyInfo In type.GetProperties()
                If prop.IsDefined(GetType(ServiceDependencyAttribute), True) Then
                    prop.SetValue(instance, Resolve(prop.PropertyType), Nothing)
                ElseIf prop.IsDefined(GetType(CreateNewAttribute), True) Then
                    prop.SetValue(instance, Items.AddNew(prop.PropertyType), Nothing)
                End If
            Next
            For Each method As MethodInfo In type.GetMethods()
                For Each subscription As EventSubscriptionAttribute In method.GetCustomAttributes(GetType(EventSubscriptionAttribute), True)
                    EventTopics(subscription.Topic).AddSubscription(instance, method)
                Next
            Next
            For Each ev As EventInfo In type.GetEvents()
                For Each publication As EventPublicationAttribute In ev.GetCustomAttributes(GetType(EventPublicationAttribute), True)
                    EventTopics(publication.Topic).AddPublication(instance, ev)
                Next
            Next
        End Sub

        ''' <summary>Unhooks an object from every event topic.</summary>
        Public Sub TearDown(ByVal instance As Object)
            EventTopics.RemoveAll(instance)
        End Sub

        Private Function Resolve(ByVal type As Type) As Object
            If type.IsAssignableFrom(Me.GetType()) Then Return Me
            Return Services.Get(type, True)
        End Function
    End Class

    Public Class ServiceCollection
        Private ReadOnly _owner As WorkItem
        Private ReadOnly _services As New Dictionary(Of Type, Object)

        Friend Sub New(ByVal owner As WorkItem)
            _owner = owner
        End Sub

        Public Sub Add(Of TService)(ByVal service As TService)
            _services(GetType(TService)) = service
        End Sub

        Public Function [Get](Of TService)(Optional ByVal ensureExists As Boolean = False) As TService
            Return CType([Get](GetType(TService), ensureExists), TService)
        End Function

        ''' <summary>Looks in this WorkItem, then in its parents; throws when asked to ensure it exists.</summary>
        Public Function [Get](ByVal serviceType As Type, ByVal ensureExists As Boolean) As Object
            Dim service As Object = Nothing
            If _services.TryGetValue(serviceType, service) Then Return service
            If _owner.Parent IsNot Nothing Then Return _owner.Parent.Services.Get(serviceType, ensureExists)
            ' In this stub a service that ensureExists demands but cannot be found raises
            ' InvalidOperationException, whereas CompositeUI raises its own
            ' ServiceMissingException.
            If ensureExists Then Throw New InvalidOperationException("Service not found: " & serviceType.FullName)
            Return Nothing
        End Function
    End Class

    ''' <summary>Objects built and kept by a WorkItem; removing one unhooks it from the event topics.</summary>
    Public Class ManagedObjectCollection(Of TItem)
        Implements IEnumerable(Of TItem)
        Private ReadOnly _owner As WorkItem
        Private ReadOnly _items As New List(Of TItem)

        Friend Sub New(ByVal owner As WorkItem)
            _owner = owner
        End Sub

        Public Function AddNew(Of T As TItem)() As T
            Return CType(AddNew(GetType(T)), T)
        End Function

        Public Function AddNew(ByVal type As Type) As TItem
            Dim item As TItem = CType(_owner.BuildNew(type), TItem)
            _items.Add(item)
            Return item
        End Function

        Public Sub Remove(ByVal item As TItem)
            If _items.Remove(item) Then _owner.TearDown(item)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of TItem) Implements IEnumerable(Of TItem).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Named workspaces; a name not found here is looked up in the parent WorkItem.</summary>
    Public Class WorkspaceCollection
        Implements IEnumerable(Of IWorkspace)
        Private ReadOnly _owner As WorkItem
        Private ReadOnly _workspaces As New Dictionary(Of String, IWorkspace)

        Friend Sub New(ByVal owner As WorkItem)
            _owner = owner
        End Sub

        Public Sub Add(ByVal workspace As IWorkspace, ByVal name As String)
            _workspaces(name) = workspace
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As IWorkspace
            Get
                Dim workspace As IWorkspace = Nothing
                If _workspaces.TryGetValue(name, workspace) Then Return workspace
                If _owner.Parent IsNot Nothing Then Return _owner.Parent.Workspaces(name)
                Throw New KeyNotFoundException("Workspace not found: " & name)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of IWorkspace) Implements IEnumerable(Of IWorkspace).GetEnumerator
            Return _workspaces.Values.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace

Namespace Microsoft.Practices.CompositeUI.SmartParts
    <AttributeUsage(AttributeTargets.Class)> _
    Public Class SmartPartAttribute
        Inherits Attribute
    End Class
End Namespace

Namespace Microsoft.Practices.ObjectBuilder
    <AttributeUsage(AttributeTargets.Constructor)> _
    Public Class InjectionConstructorAttribute
        Inherits Attribute
    End Class

    <AttributeUsage(AttributeTargets.Property)> _
    Public Class CreateNewAttribute
        Inherits Attribute
    End Class
End Namespace
