Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace TALMEBEX.Infrastructure.Control

    Public Enum AcceptedType
        string_type
        number_type
        integer_type
    End Enum

    ''' <summary>A binding that writes back only a value the user changed.</summary>
    Public Class WicBinding
        Inherits Binding
        Private _shown As Object

        Public Sub New(ByVal propertyName As String, ByVal dataSource As Object, ByVal dataMember As String, ByVal formattingEnabled As Boolean)
            MyBase.New(propertyName, dataSource, dataMember, formattingEnabled)
        End Sub

        Protected Overrides Sub OnFormat(ByVal e As ConvertEventArgs)
            MyBase.OnFormat(e)
            _shown = e.Value
        End Sub

        ''' <summary>The control still shows what was read, so the record keeps its own value.</summary>
        Protected Overrides Sub OnParse(ByVal e As ConvertEventArgs)
            If Object.Equals(e.Value, _shown) AndAlso BindingManagerBase.Current IsNot Nothing Then
                e.Value = BindingManagerBase.GetItemProperties().Find(BindingMemberInfo.BindingField, False).GetValue(BindingManagerBase.Current)
            Else
                MyBase.OnParse(e)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Marks required labels, and holds what may be typed into a text box to its value type,
    ''' sign and number of integer digits.
    ''' </summary>
    Public Class WICExtender
        Inherits Component
        Implements IExtenderProvider

        Private Class InputRule
            Public ValueType As AcceptedType = AcceptedType.string_type
            Public CanBeNegative As Boolean
            Public IntegerLength As Byte
            Public NeverResize As Boolean
        End Class

        Private ReadOnly _rules As New Dictionary(Of System.Windows.Forms.Control, InputRule)

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Function CanExtend(ByVal extendee As Object) As Boolean Implements IExtenderProvider.CanExtend
            Return TypeOf extendee Is System.Windows.Forms.Control
        End Function

        ''' <summary>A required label is red and starts with an asterisk.</summary>
        Public Sub SetRequired(ByVal control As System.Windows.Forms.Control, ByVal value As Boolean)
            Dim text As String = control.Text.TrimStart("*"c)
            control.Text = If(value, "*" & text, text)
            control.ForeColor = If(value, Color.Red, SystemColors.ControlText)
        End Sub

        Public Sub SetNeverResize(ByVal control As System.Windows.Forms.Control, ByVal value As Boolean)
            RuleOf(control).NeverResize = value
        End Sub

        Public Sub SetCanBeNegative(ByVal control As System.Windows.Forms.Control, ByVal value As Boolean)
            RuleOf(control).CanBeNegative = value
        End Sub

        Public Sub SetIntegerLength(ByVal control As System.Windows.Forms.Control, ByVal value As Byte)
            RuleOf(control).IntegerLength = value
        End Sub

        Public Sub SetValueType(ByVal control As System.Windows.Forms.Control, ByVal value As AcceptedType)
            RuleOf(control).ValueType = value
        End Sub

        Private Function RuleOf(ByVal control As System.Windows.Forms.Control) As InputRule
            If Not _rules.ContainsKey(control) Then
                _rules(control) = New InputRule()
                If TypeOf control Is TextBox Then AddHandler control.KeyPress, AddressOf OnKeyPress
            End If
            Return _rules(control)
        End Function

        Private Sub OnKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            If Char.IsControl(e.KeyChar) Then Return
            Dim box As TextBox = CType(sender, TextBox)
            Dim text As String = box.Text.Remove(box.SelectionStart, box.SelectionLength).Insert(box.SelectionStart, e.KeyChar)
            e.Handled = Not IsAccepted(_rules(box), text)
        End Sub

        Private Shared Function IsAccepted(ByVal rule As InputRule, ByVal text As String) As Boolean
            If rule.ValueType = AcceptedType.string_type Then Return True
            Dim pattern As String = If(rule.ValueType = AcceptedType.integer_type, "^(-?)(\d*)$", "^(-?)(\d*)(\.\d*)?$")
            Dim match As Match = Regex.Match(text, pattern)
            If Not match.Success Then Return False
            If match.Groups(1).Length > 0 AndAlso Not rule.CanBeNegative Then Return False
            Return rule.IntegerLength = 0 OrElse match.Groups(2).Length <= rule.IntegerLength
        End Function
    End Class

    ''' <summary>A combo box that shows MyList when read-only and MyActiveList while editing.</summary>
    Public Class WICComboBox
        Inherits ComboBox
        Private _readOnly As Boolean
        Private _myList As Object
        Private _myActiveList As Object

        Public Property AllowNull() As Boolean
        Public Property Type() As AcceptedType

        Public Property MyList() As Object
            Get
                Return _myList
            End Get
            Set(ByVal value As Object)
                _myList = value
                ShowList()
            End Set
        End Property

        Public Property MyActiveList() As Object
            Get
                Return _myActiveList
            End Get
            Set(ByVal value As Object)
                _myActiveList = value
                ShowList()
            End Set
        End Property

        Public Property [ReadOnly]() As Boolean
            Get
                Return _readOnly
            End Get
            Set(ByVal value As Boolean)
                _readOnly = value
                Enabled = Not value
                ShowList()
            End Set
        End Property

        ''' <summary>Swaps the list, then reads the bound value again so the switch changes no data.</summary>
        Private Sub ShowList()
            Dim list As Object = If(_readOnly, _myList, _myActiveList)
            If list Is Nothing OrElse list Is DataSource Then Return
            DataSource = list
            For Each item As Binding In DataBindings
                item.ReadValue()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A grid that remembers the row being edited and whether it is valid, and follows the user's
    ''' add, edit and delete rights.
    ''' </summary>
    Public Class WICDataGridView
        Inherits DataGridView
        Private _canEdit As Boolean = True

        ''' <summary>Only the columns the screen defines are shown.</summary>
        Public Sub New()
            AutoGenerateColumns = False
        End Sub

        Public Property RowEditing() As Integer = -1
        Public Property RowValid() As Boolean = True
        Public Property AddRowButton() As Button
        Public Property RemoveRowButton() As Button

        Public Shadows Property [ReadOnly]() As Boolean
            Get
                Return MyBase.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                MyBase.ReadOnly = value OrElse Not _canEdit
            End Set
        End Property

        Public Sub SetSecurity(ByVal canAdd As Boolean, ByVal canEdit As Boolean, ByVal canDelete As Boolean)
            _canEdit = canEdit
            Me.ReadOnly = MyBase.ReadOnly
            AllowUserToAddRows = AllowUserToAddRows AndAlso canAdd
            AllowUserToDeleteRows = AllowUserToDeleteRows AndAlso canDelete
        End Sub

        ''' <summary>The item of the row being edited, or of the current row when none is.</summary>
        Public Function CurrentEditItem(Of T)() As T
            Dim index As Integer = If(RowEditing > -1 AndAlso RowEditing < Rows.Count, RowEditing, CurrentCell.RowIndex)
            Return CType(Rows(index).DataBoundItem, T)
        End Function

        ''' <summary>Combo box and text box columns get the cells below.</summary>
        Protected Overrides Sub OnColumnAdded(ByVal e As DataGridViewColumnEventArgs)
            Dim combo As DataGridViewComboBoxColumn = TryCast(e.Column, DataGridViewComboBoxColumn)
            Dim text As DataGridViewTextBoxColumn = TryCast(e.Column, DataGridViewTextBoxColumn)
            If combo IsNot Nothing AndAlso Not TypeOf combo.CellTemplate Is ComboBoxCell Then
                combo.CellTemplate = New ComboBoxCell With {.DropDownWidth = combo.DropDownWidth}
            ElseIf text IsNot Nothing AndAlso Not TypeOf text.CellTemplate Is TextBoxCell Then
                text.CellTemplate = New TextBoxCell With {.MaxInputLength = text.MaxInputLength}
            End If
            MyBase.OnColumnAdded(e)
        End Sub

        ''' <summary>
        ''' Leaves a blank text unparsed, for the screen's validation to see, and sets it as no value;
        ''' a text or a value set in code (such as 0) is converted to the type of the bound property.
        ''' </summary>
        Private Class TextBoxCell
            Inherits DataGridViewTextBoxCell

            Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle, ByVal formattedValueTypeConverter As TypeConverter, ByVal valueTypeConverter As TypeConverter) As Object
                If String.IsNullOrWhiteSpace(Convert.ToString(formattedValue)) Then Return formattedValue
                Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
            End Function

            Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
                Dim item As Object = DataGridView.Rows(rowIndex).DataBoundItem
                If item IsNot Nothing AndAlso TypeOf value Is IConvertible Then
                    Dim type As Type = TypeDescriptor.GetProperties(item)(OwningColumn.DataPropertyName).PropertyType
                    value = If(String.IsNullOrWhiteSpace(value.ToString()), Nothing, Convert.ChangeType(value, type))
                End If
                Return MyBase.SetValue(rowIndex, value)
            End Function
        End Class

        ''' <summary>
        ''' Shows the display text of the list item that holds the cell's value (nothing when none
        ''' does); its editor starts on that item, and the cell takes the value of the item chosen.
        ''' </summary>
        Private Class ComboBoxCell
            Inherits DataGridViewComboBoxCell

            Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
                MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
                Dim editor As ComboBox = CType(DataGridView.EditingControl, ComboBox)
                editor.SelectedIndex = -1
                If GetValue(rowIndex) IsNot Nothing Then editor.SelectedValue = GetValue(rowIndex)
            End Sub

            Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter, ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
                If DataSource Is Nothing Then Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
                Dim props As PropertyDescriptorCollection = ListBindingHelper.GetListItemProperties(DataSource)
                Return (From item As Object In CType(DataSource, IEnumerable)
                        Where Object.Equals(props.Find(ValueMember, False).GetValue(item), value)
                        Select props.Find(DisplayMember, False).GetValue(item)).FirstOrDefault()
            End Function

            Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As DataGridViewCellStyle, ByVal formattedValueTypeConverter As TypeConverter, ByVal valueTypeConverter As TypeConverter) As Object
                Dim editor As ComboBox = TryCast(DataGridView.EditingControl, ComboBox)
                If editor Is Nothing Then Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
                Return editor.SelectedValue
            End Function
        End Class

        ''' <summary>The current cell can be one of a row already removed, with no column: nothing to leave.</summary>
        Protected Overrides Sub OnCellLeave(ByVal e As DataGridViewCellEventArgs)
            If e.ColumnIndex >= 0 Then MyBase.OnCellLeave(e)
        End Sub

        ''' <summary>Once the row being edited, or a row before it, is removed, no row is being edited.</summary>
        Protected Overrides Sub OnRowsRemoved(ByVal e As DataGridViewRowsRemovedEventArgs)
            If RowEditing >= e.RowIndex Then RowEditing = -1
            MyBase.OnRowsRemoved(e)
        End Sub

        Protected Overrides Sub OnCellBeginEdit(ByVal e As DataGridViewCellCancelEventArgs)
            MyBase.OnCellBeginEdit(e)
            If Not e.Cancel Then RowEditing = e.RowIndex
        End Sub
    End Class

End Namespace
