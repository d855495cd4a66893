' Stand-in for the Composite UI Application Block's event broker: named topics that call their
' subscribed methods when fired, either directly or through a published .NET event.
Imports System.Reflection

Namespace Microsoft.Practices.CompositeUI.EventBroker

    Public Enum ThreadOption
        Publisher
        UserInterface
    End Enum

    Public Enum PublicationScope
        [Global]
    End Enum

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)> _
    Public Class EventSubscriptionAttribute
        Inherits Attribute

        Public Sub New(ByVal topic As String)
            Me.Topic = topic
        End Sub

        Public Sub New(ByVal topic As String, ByVal thread As ThreadOption)
            Me.Topic = topic
            Me.Thread = thread
        End Sub

        Public ReadOnly Property Topic() As String
        ''' <summary>Every topic is fired on the thread that fires it; in this shell that is the UI thread.</summary>
        Public Property Thread() As ThreadOption
    End Class

    <AttributeUsage(AttributeTargets.Event)> _
    Public Class EventPublicationAttribute
        Inherits Attribute

        ''' <summary>
        ''' The scope argument is ignored here, so every publication acts as global. CompositeUI
        ''' also honours WorkItem and Descendants scopes.
        ''' </summary>
        Public Sub New(ByVal topic As String, ByVal scope As PublicationScope)
            Me.Topic = topic
        End Sub

        Public ReadOnly Property Topic() As String
    End Class

    Public Class EventTopicCollection
        Private ReadOnly _topics As New Dictionary(Of String, EventTopic)

        Default Public ReadOnly Property Item(ByVal name As String) As EventTopic
            Get
                If Not _topics.ContainsKey(name) Then _topics(name) = New EventTopic()
                Return _topics(name)
            End Get
        End Property

        Friend Sub RemoveAll(ByVal instance As Object)
            For Each topic As EventTopic In _topics.Values
                topic.Remove(instance)
            Next
        End Sub
    End Class

    Public Class EventTopic
        Private ReadOnly _subscriptions As New List(Of KeyValuePair(Of Object, MethodInfo))
        Private ReadOnly _publications As New List(Of Publication)

        ''' <summary>Calls every subscriber with the sender and the arguments.</summary>
        Public Sub Fire(ByVal sender As Object, ByVal e As System.EventArgs, ByVal workItem As WorkItem, ByVal scope As PublicationScope)
            ' In this stub the first exception from a subscriber ends the loop and is rethrown at
            ' once. CompositeUI instead calls every subscriber and then throws an
            ' EventTopicException that gathers the failures.
            For Each subscription As KeyValuePair(Of Object, MethodInfo) In _subscriptions.ToArray()
                Try
                    subscription.Value.Invoke(subscription.Key, New Object() {sender, e})
                Catch ex As TargetInvocationException
                    Throw ex.InnerException
                End Try
            Next
        End Sub

        Friend Sub AddSubscription(ByVal subscriber As Object, ByVal method As MethodInfo)
            _subscriptions.Add(New KeyValuePair(Of Object, MethodInfo)(subscriber, method))
        End Sub

        Friend Sub AddPublication(ByVal publisher As Object, ByVal ev As EventInfo)
            _publications.Add(New Publication(Me, publisher, ev))
        End Sub

        Friend Sub Remove(ByVal instance As Object)
            _subscriptions.RemoveAll(Function(s) s.Key Is instance)
            For Each publication As Publication In _publications.FindAll(Function(p) p.Publisher Is instance)
                publication.Unhook()
                _publications.Remove(publication)
            Next
        End Sub

        ''' <summary>Fires the topic whenever the publisher raises its event.</summary>
        Private Class Publication
            Private ReadOnly _topic As EventTopic
            Private ReadOnly _event As EventInfo
            Private ReadOnly _handler As [Delegate]
            Public ReadOnly Publisher As Object

            Public Sub New(ByVal topic As EventTopic, ByVal publisher As Object, ByVal ev As EventInfo)
                _topic = topic
                _event = ev
                Me.Publisher = publisher
                _handler = [Delegate].CreateDelegate(ev.EventHandlerType, Me, GetType(Publication).GetMethod("OnEvent"))
                ev.AddEventHandler(publisher, _handler)
            End Sub

            Public Sub OnEvent(ByVal sender As Object, ByVal e As System.EventArgs)
                _topic.Fire(sender, e, Nothing, PublicationScope.Global)
            End Sub

            Public Sub Unhook()
                _event.RemoveEventHandler(Publisher, _handler)
            End Sub
        End Class
    End Class

End Namespace
