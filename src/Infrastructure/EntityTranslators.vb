Imports TALMEBEX.Infrastructure.Interface.Services

Namespace TALMEBEX.Infrastructure.Interface.Services

    ''' <summary>
    ''' Each implementation declares the type pairs it handles through CanTranslate. The service
    ''' asks CanTranslate before it calls Translate, and it passes itself in so that a translator
    ''' can hand nested values back to it.
    ''' </summary>
    Public Interface IEntityTranslator
        Function CanTranslate(ByVal targetType As Type, ByVal sourceType As Type) As Boolean
        Function Translate(ByVal service As IEntityTranslatorService, ByVal targetType As Type, ByVal source As Object) As Object
    End Interface

    Public Interface IEntityTranslatorService
        Sub RegisterEntityTranslator(ByVal translator As IEntityTranslator)
        Sub RemoveEntityTranslator(ByVal translator As IEntityTranslator)
        Function Translate(Of T)(ByVal source As Object) As T
    End Interface

End Namespace

Namespace TALMEBEX.Infrastructure.Library.EntityTranslators

    ''' <summary>Translates between one business (client) type and one service type, both ways.</summary>
    Public MustInherit Class EntityMapperTranslator(Of TBusiness, TService)
        Implements IEntityTranslator

        ''' <summary>
        ''' This is true for exactly two directions: TService to TBusiness, and TBusiness to
        ''' TService. The match is by exact type, so a subclass of either type does not qualify.
        ''' </summary>
        Public Function CanTranslate(ByVal targetType As Type, ByVal sourceType As Type) As Boolean Implements IEntityTranslator.CanTranslate
            Return (targetType Is GetType(TBusiness) AndAlso sourceType Is GetType(TService)) OrElse _
                   (targetType Is GetType(TService) AndAlso sourceType Is GetType(TBusiness))
        End Function

        Public Function Translate(ByVal service As IEntityTranslatorService, ByVal targetType As Type, ByVal source As Object) As Object Implements IEntityTranslator.Translate
            ' The direction is chosen from the target type alone. A TBusiness target calls
            ' ServiceToBusiness, and any other target calls BusinessToService. The CType cast
            ' throws if source is not of the type that direction expects.
            If targetType Is GetType(TBusiness) Then
                Return ServiceToBusiness(service, CType(source, TService))
            End If
            Return BusinessToService(service, CType(source, TBusiness))
        End Function

        ''' <summary>
        ''' Both overrides receive the service so that they can translate child objects or arrays
        ''' through the same registered translators.
        ''' </summary>
        Protected MustOverride Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As TBusiness) As TService

        Protected MustOverride Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As TService) As TBusiness
    End Class

    ''' <summary>Translates objects, and arrays item by item, through the latest registered translator that fits.</summary>
    Public Class EntityTranslatorService
        Implements IEntityTranslatorService
        ''' <summary>
        ''' Registration order matters, because lookup searches from the end. A translator
        ''' registered later wins over an earlier one for the same pair. Registering the same
        ''' translator twice adds two entries, and Remove takes out only the first.
        ''' </summary>
        Private ReadOnly _translators As New List(Of IEntityTranslator)

        Public Sub RegisterEntityTranslator(ByVal translator As IEntityTranslator) Implements IEntityTranslatorService.RegisterEntityTranslator
            _translators.Add(translator)
        End Sub

        Public Sub RemoveEntityTranslator(ByVal translator As IEntityTranslator) Implements IEntityTranslatorService.RemoveEntityTranslator
            _translators.Remove(translator)
        End Sub

        Public Function Translate(Of T)(ByVal source As Object) As T Implements IEntityTranslatorService.Translate
            ' A Nothing source comes back as Nothing, which the cast turns into the default of T.
            Return CType(Translate(GetType(T), source), T)
        End Function

        Private Function Translate(ByVal targetType As Type, ByVal source As Object) As Object
            If source Is Nothing Then Return Nothing
            ' An array is mapped item by item into a new array of the target element type and the
            ' same length. Each item goes through this method again, so each item finds its
            ' translator by its own runtime type.
            If targetType.IsArray AndAlso TypeOf source Is Array Then
                Dim items As Array = CType(source, Array)
                Dim result As Array = Array.CreateInstance(targetType.GetElementType(), items.Length)
                For i As Integer = 0 To items.Length - 1
                    result.SetValue(Translate(targetType.GetElementType(), items.GetValue(i)), i)
                Next
                Return result
            End If
            ' The lookup uses the runtime type of source, not the type the caller declared.
            Dim translator As IEntityTranslator = _translators.FindLast(Function(t) t.CanTranslate(targetType, source.GetType()))
            If translator Is Nothing Then
                ' When no translator fits, the call throws and names both types rather than
                ' returning Nothing.
                Throw New InvalidOperationException("No translator from " & source.GetType().FullName & " to " & targetType.FullName)
            End If
            Return translator.Translate(Me, targetType, source)
        End Function
    End Class

End Namespace
