Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace TALMEBEX.Infrastructure.Interface.BusinessEntities

    ''' <summary>
    ''' Base of the client entities: ID, insert and modify stamps, and change tracking. A record
    ''' has changed when a property named in OriginalValues (filled when it is loaded) no longer
    ''' holds that value; values not recorded there are for display only.
    ''' </summary>
    Public MustInherit Class ClientEntity
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public ReadOnly Property OriginalValues() As New Dictionary(Of String, Object)
        Public Property isNew() As Boolean
        Public Property ID() As Guid
        Public Property InsertStfpID() As Guid
        Public Property InsertDt() As DateTime
        Public Property LocalInsertDt() As DateTime
        Public Property ModifyStfpID() As Guid
        Public Property ModifyDt() As DateTime
        Public Property LocalModifiedDt() As DateTime
        Public Property ModifiedUserName() As String

        Public ReadOnly Property isChanged() As Boolean
            Get
                Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me)
                For Each original As KeyValuePair(Of String, Object) In OriginalValues
                    If Not Object.Equals(props.Find(original.Key, False).GetValue(Me), original.Value) Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>Sets a bound property's field and tells the bindings when the value changes.</summary>
        Protected Sub SetField(Of T)(ByRef field As T, ByVal value As T, <CallerMemberName()> Optional ByVal propertyName As String = Nothing)
            If Object.Equals(field, value) Then Return
            field = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
