' Stand-in for Enterprise Library Validation: Validation.Validate runs the self-validation
' methods of the target's class and gathers the results they add.
Imports System.Reflection
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Namespace Microsoft.Practices.EnterpriseLibrary.Validation

    Public Class ValidationResult
        Public Sub New(ByVal message As String, ByVal target As Object, ByVal key As String)
            Me.Message = message
            Me.Target = target
            Me.Key = key
        End Sub

        Public ReadOnly Property Message() As String
        Public ReadOnly Property Target() As Object
        Public ReadOnly Property Key() As String
    End Class

    Public Class ValidationResults
        Implements IEnumerable(Of ValidationResult)
        Private ReadOnly _results As New List(Of ValidationResult)

        Public Sub AddResult(ByVal result As ValidationResult)
            _results.Add(result)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ValidationResult) Implements IEnumerable(Of ValidationResult).GetEnumerator
            Return _results.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public NotInheritable Class Validation
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Only self-validation methods run here, and only when the class carries
        ''' HasSelfValidation. Enterprise Library's Validate also applies the validator attributes
        ''' and configured rule sets for the type.
        ''' </summary>
        Public Shared Function Validate(Of T)(ByVal target As T) As ValidationResults
            Dim results As New ValidationResults()
            Dim type As Type = target.GetType()
            If type.IsDefined(GetType(HasSelfValidationAttribute), True) Then
                For Each method As MethodInfo In type.GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    If method.IsDefined(GetType(SelfValidationAttribute), True) Then
                        method.Invoke(target, New Object() {results})
                    End If
                Next
            End If
            Return results
        End Function
    End Class

End Namespace

Namespace Microsoft.Practices.EnterpriseLibrary.Validation.Validators
    <AttributeUsage(AttributeTargets.Class)> _
    Public Class HasSelfValidationAttribute
        Inherits Attribute
    End Class

    <AttributeUsage(AttributeTargets.Method)> _
    Public Class SelfValidationAttribute
        Inherits Attribute
    End Class
End Namespace
