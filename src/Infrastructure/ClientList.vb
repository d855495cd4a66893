Imports System.ComponentModel

Namespace TALMEBEX.Infrastructure.Interface.BusinessEntities

    ''' <summary>A bindable list of client entities for grids, combo boxes and binding sources.</summary>
    Public Class ClientList(Of T)
        Inherits BindingList(Of T)

        Public Sub New()
            MyBase.New(New List(Of T))
            AllowNew = True
        End Sub

        Public Sub New(ByVal items As IEnumerable(Of T))
            MyBase.New(New List(Of T)(items))
            AllowNew = True
        End Sub

        Public Sub AddRange(ByVal items As IEnumerable(Of T))
            For Each item As T In items
                Add(item)
            Next
        End Sub

        ''' <summary>Sorts the list in place by the value of the named property.</summary>
        Public Sub SortList(ByVal propertyName As String, ByVal direction As ListSortDirection)
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(T)).Find(propertyName, False)
            Dim sign As Integer = If(direction = ListSortDirection.Ascending, 1, -1)
            CType(Items, List(Of T)).Sort(Function(a, b) sign * Comparer.Default.Compare(prop.GetValue(a), prop.GetValue(b)))
            ResetBindings()
        End Sub

        ''' <summary>Adds to result every item whose named properties equal the given values.</summary>
        Public Sub FindIntheList(ByVal criteria As Hashtable, ByVal result As ClientList(Of T))
            Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))
            For Each item As T In Items
                Dim matches As Boolean = True
                For Each criterion As DictionaryEntry In criteria
                    matches = matches AndAlso Object.Equals(props.Find(CStr(criterion.Key), False).GetValue(item), criterion.Value)
                Next
                If matches Then result.Add(item)
            Next
        End Sub
    End Class

End Namespace
