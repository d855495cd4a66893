Imports System.Drawing
Imports System.Windows.Forms

Namespace TALMEBEX.Infrastructure.Layout

    ''' <summary>
    ''' Record navigator: a label, a combo listing the records, Previous and Next, and Add, Edit and
    ''' Delete buttons. The form that holds it does the work behind each button.
    ''' </summary>
    Public Class NavigatorControl
        Inherits UserControl
        ''' <summary>
        ''' This flag is set only inside ResetCurrent. It stops the combo changes made there from
        ''' being raised as NavigatorSelectedIndexChanged, which would otherwise move the binding
        ''' source back while it is being read.
        ''' </summary>
        Private _resetting As Boolean

        Public ReadOnly lblNavigatorLeft As New Label()
        ''' <summary>
        ''' The combo is public, so the hosting form can read its SelectedIndex directly.
        ''' </summary>
        Public ReadOnly cboNavigator As New ComboBox()
        ''' <summary>
        ''' The buttons are declared WithEvents so that the one handler, OnButtonClick, can take the
        ''' Click event of all five.
        ''' </summary>
        Private WithEvents btnPrevious As New Button()
        Private WithEvents btnNext As New Button()
        Private WithEvents btnAdd As New Button()
        Private WithEvents btnEdit As New Button()
        Private WithEvents btnDelete As New Button()

        Public Event MovePreviousItemClick As EventHandler
        Public Event MoveNextItemClick As EventHandler
        Public Event AddNewItemClick As EventHandler
        Public Event EditItemClick As EventHandler
        Public Event DeleteItemClick As EventHandler
        ''' <summary>
        ''' This event is raised only for changes the user makes, never for changes made by
        ''' ResetCurrent.
        ''' </summary>
        Public Event NavigatorSelectedIndexChanged As EventHandler

        Public Sub New()
            Size = New Size(780, 30)
            lblNavigatorLeft.Location = New Point(0, 4)
            cboNavigator.Location = New Point(145, 3)
            ' DropDownList stops the user from typing text that matches no record. Each combo
            ' index stays a record index.
            cboNavigator.DropDownStyle = ComboBoxStyle.DropDownList
            AddHandler cboNavigator.SelectedIndexChanged, AddressOf OnComboSelectedIndexChanged
            ' A record with no name yet (a new one) is listed blank.
            cboNavigator.FormattingEnabled = True
            ' The text is replaced only when the value being formatted is the list item itself,
            ' which would otherwise display through the item's ToString. Any real member value
            ' passes through unchanged.
            AddHandler cboNavigator.Format, Sub(sender, e) e.Value = If(e.Value Is e.ListItem, String.Empty, e.Value)
            Controls.Add(lblNavigatorLeft)
            Controls.Add(cboNavigator)
            ' The buttons sit side by side 57 pixels apart, each 55 wide. Their left edges fall at
            ' 490, 547, 604, 661 and 718, so Delete ends at 773, inside the control's 780 width.
            Dim x As Integer = 490
            For Each button As Button In New Button() {btnPrevious, btnNext, btnAdd, btnEdit, btnDelete}
                button.Location = New Point(x, 2)
                button.Size = New Size(55, 24)
                Controls.Add(button)
                x += 57
            Next
            btnPrevious.Text = "< &Prev"
            btnNext.Text = "&Next >"
            btnAdd.Text = "A&dd"
            btnEdit.Text = "&Edit"
            btnDelete.Text = "De&lete"
        End Sub

        ''' <summary>
        ''' This must be set before ResetCurrent or any navigation is used. Every one of those reads
        ''' it without a null check.
        ''' </summary>
        Public Property BindingSource() As BindingSource

        Public Property NavigatorLabelText() As String
            Get
                Return lblNavigatorLeft.Text
            End Get
            Set(ByVal value As String)
                lblNavigatorLeft.Text = value
            End Set
        End Property

        Public Property DisplayMember() As String
            Get
                Return cboNavigator.DisplayMember
            End Get
            Set(ByVal value As String)
                cboNavigator.DisplayMember = value
            End Set
        End Property

        Public Property ValueMember() As String
            Get
                Return cboNavigator.ValueMember
            End Get
            Set(ByVal value As String)
                cboNavigator.ValueMember = value
            End Set
        End Property

        ''' <summary>
        ''' The Used properties show or hide a button, while the Enabled properties below grey it
        ''' out. A hidden button stays hidden whatever its Enabled value is.
        ''' </summary>
        Public Property NavigatorAddIsUsed() As Boolean
            Get
                Return btnAdd.Visible
            End Get
            Set(ByVal value As Boolean)
                btnAdd.Visible = value
            End Set
        End Property

        Public Property NavigatorEditIsUsed() As Boolean
            Get
                Return btnEdit.Visible
            End Get
            Set(ByVal value As Boolean)
                btnEdit.Visible = value
            End Set
        End Property

        Public Property NavigatorDeleteIsUsed() As Boolean
            Get
                Return btnDelete.Visible
            End Get
            Set(ByVal value As Boolean)
                btnDelete.Visible = value
            End Set
        End Property

        Public Property NavigatorAddIsEnabled() As Boolean
            Get
                Return btnAdd.Enabled
            End Get
            Set(ByVal value As Boolean)
                btnAdd.Enabled = value
            End Set
        End Property

        Public Property NavigatorEditIsEnabled() As Boolean
            Get
                Return btnEdit.Enabled
            End Get
            Set(ByVal value As Boolean)
                btnEdit.Enabled = value
            End Set
        End Property

        Public Property NavigatorDeleteIsEnabled() As Boolean
            Get
                Return btnDelete.Enabled
            End Get
            Set(ByVal value As Boolean)
                btnDelete.Enabled = value
            End Set
        End Property

        ''' <summary>Previous, Next and the combo; locked while the current record is invalid.</summary>
        Public Property EnableNavigation() As Boolean
            Get
                ' The getter reports only the combo. The setter keeps Previous and Next in step
                ' with it.
                Return cboNavigator.Enabled
            End Get
            Set(ByVal value As Boolean)
                cboNavigator.Enabled = value
                btnPrevious.Enabled = value
                btnNext.Enabled = value
            End Set
        End Property

        ''' <summary>Lists the binding source's records in the combo and selects the current one.</summary>
        Public Sub ResetCurrent()
            _resetting = True
            Try
                ' The list is assigned only when it is a different list. Assigning the same list
                ' again would rebind the combo and reset its selection.
                If cboNavigator.DataSource IsNot BindingSource.List Then cboNavigator.DataSource = BindingSource.List
                ' The combo's list may not have caught up with a record just removed.
                CType(cboNavigator.BindingContext(cboNavigator.DataSource), CurrencyManager).Refresh()
                ' A Position of -1, which means an empty list, clears the combo's selection.
                cboNavigator.SelectedIndex = BindingSource.Position
            Finally
                ' The flag is cleared in Finally, so a failure above cannot leave the combo's
                ' events muted for good.
                _resetting = False
            End Try
        End Sub

        Private Sub OnComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The event is raised only for changes the user makes, never for the changes that
            ' ResetCurrent makes.
            If Not _resetting Then RaiseEvent NavigatorSelectedIndexChanged(Me, e)
        End Sub

        ''' <summary>
        ''' One handler serves all five buttons. It picks the event to raise by comparing the sender
        ''' with each button, so each click raises exactly one event.
        ''' </summary>
        Private Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrevious.Click, btnNext.Click, btnAdd.Click, btnEdit.Click, btnDelete.Click
            If sender Is btnPrevious Then RaiseEvent MovePreviousItemClick(Me, e)
            If sender Is btnNext Then RaiseEvent MoveNextItemClick(Me, e)
            If sender Is btnAdd Then RaiseEvent AddNewItemClick(Me, e)
            If sender Is btnEdit Then RaiseEvent EditItemClick(Me, e)
            If sender Is btnDelete Then RaiseEvent DeleteItemClick(Me, e)
        End Sub
    End Class

    ''' <summary>
    ''' Base of the record screens: a header, the record navigator, the last-modified labels and a
    ''' hidden box that takes the focus to commit the edited control. Screens start read-only; Add
    ''' and Edit unlock them, within the user's rights set in _canAdd, _canEdit and _canDelete.
    ''' </summary>
    Public Class BaseClass_Navigator_Form
        Inherits Form

        ''' <summary>
        ''' The form is declared WithEvents so that the private handlers below can bind to the
        ''' navigator's events with Handles clauses.
        ''' </summary>
        Protected WithEvents baseNavigatorUserControl As New NavigatorControl()
        Protected lblmodifiedDate As New Label()
        Protected lblModifiedUser As New Label()
        Protected txtFocus As New TextBox()
        Private ReadOnly lblHeader As New Label()
        Private ReadOnly lblModifiedCaption As New Label()

        ''' <summary>
        ''' Derived screens must set these rights before the form is first shown, because OnShown
        ''' copies them into the buttons at that time.
        ''' </summary>
        Protected _canAdd As Boolean
        Protected _canEdit As Boolean
        Protected _canDelete As Boolean
        ''' <summary>True while the screen is being edited, so that changes are validated.</summary>
        Protected _enableValidate As Boolean

        Public Sub New()
            lblHeader.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
            lblHeader.SetBounds(8, 2, 600, 24)
            baseNavigatorUserControl.Location = New Point(8, 32)
            lblModifiedCaption.Text = "Last modified:"
            lblModifiedCaption.SetBounds(12, 450, 90, 20)
            lblmodifiedDate.SetBounds(105, 450, 150, 20)
            lblModifiedUser.SetBounds(260, 450, 250, 20)
            ' The box is placed at -100,-100, off the visible area but still focusable. A derived
            ' screen can give it the focus to make the control being edited commit its value.
            txtFocus.SetBounds(-100, -100, 10, 20)
            Controls.AddRange(New System.Windows.Forms.Control() {lblHeader, baseNavigatorUserControl, lblModifiedCaption, lblmodifiedDate, lblModifiedUser, txtFocus})
        End Sub

        Public Property ViewName() As String

        Public Property HeaderText() As String
            Get
                Return lblHeader.Text
            End Get
            Set(ByVal value As String)
                lblHeader.Text = value
            End Set
        End Property

        Protected ReadOnly Property NavigatorControl() As NavigatorControl
            Get
                Return baseNavigatorUserControl
            End Get
        End Property

        ''' <summary>
        ''' This base version only switches validation. Overrides lock or unlock the screen's own
        ''' controls.
        ''' </summary>
        Protected Overridable Sub MakeReadOnly(ByVal value As Boolean)
            _enableValidate = Not value
        End Sub

        ''' <summary>Add, Edit and Delete follow the user's rights once they are known.</summary>
        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            NavigatorControl.NavigatorAddIsEnabled = _canAdd
            NavigatorControl.NavigatorEditIsEnabled = _canEdit
            NavigatorControl.NavigatorDeleteIsEnabled = _canDelete
            ' The base call comes after the rights are applied, so the Shown event handlers
            ' already see the final button states.
            MyBase.OnShown(e)
        End Sub

        Protected Overridable Sub OnMoveNextItemClick()
            ' At the last record MoveNext does not move. ResetCurrent still runs, so the combo
            ' stays in step with the binding source either way.
            NavigatorControl.BindingSource.MoveNext()
            NavigatorControl.ResetCurrent()
        End Sub

        Protected Overridable Sub OnMovePreviousItemClick()
            NavigatorControl.BindingSource.MovePrevious()
            NavigatorControl.ResetCurrent()
        End Sub

        ''' <summary>Unlocks the screen and adds a record; the binding source's AddingNew supplies it.</summary>
        Protected Overridable Sub OnAddNewItemClick()
            ' The flag is set here as well as through MakeReadOnly, so it stays true even if an
            ' override of MakeReadOnly does not call the base.
            _enableValidate = True
            MakeReadOnly(False)
            ' BindingSource.AddNew throws when AllowNew is false, so AllowNew is switched on
            ' first.
            NavigatorControl.BindingSource.AllowNew = True
            Dim item As Object = NavigatorControl.BindingSource.AddNew()
            ' EndEdit commits the pending new item. Otherwise moving the position could cancel the
            ' item and remove it again.
            NavigatorControl.BindingSource.EndEdit()
            ' The position comes from IndexOf rather than assuming the end of the list, since the
            ' new item may not be placed last.
            NavigatorControl.BindingSource.Position = NavigatorControl.BindingSource.IndexOf(item)
            NavigatorControl.ResetCurrent()
        End Sub

        ''' <summary>
        ''' Edit only unlocks the screen. It leaves the record and the position as they are.
        ''' </summary>
        Protected Overridable Sub OnEditItemClick()
            _enableValidate = True
            MakeReadOnly(False)
        End Sub

        ''' <summary>Removes the current record; returns whether it was removed.</summary>
        Protected Overridable Function DeleteItem() As Boolean
            ' Overrides can return False to keep the record, for example after the user cancels.
            ' The caller then leaves navigation as it was.
            NavigatorControl.BindingSource.RemoveCurrent()
            Return True
        End Function

        Protected Overridable Sub OnCboNavigatorSelectedIndexChanged()
            ' An index of -1, which means nothing is selected, is ignored so that clearing the
            ' combo does not move the record. Any other index is used as a position, because the
            ' combo lists BindingSource.List in the same order.
            If NavigatorControl.cboNavigator.SelectedIndex >= 0 Then
                NavigatorControl.BindingSource.Position = NavigatorControl.cboNavigator.SelectedIndex
            End If
        End Sub

        Private Sub OnMoveNext(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.MoveNextItemClick
            OnMoveNextItemClick()
        End Sub

        Private Sub OnMovePrevious(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.MovePreviousItemClick
            OnMovePreviousItemClick()
        End Sub

        Private Sub OnAdd(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.AddNewItemClick
            OnAddNewItemClick()
        End Sub

        Private Sub OnEdit(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.EditItemClick
            OnEditItemClick()
        End Sub

        ''' <summary>Once the record is gone, moving to another is allowed again.</summary>
        Private Sub OnDelete(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.DeleteItemClick
            ' With no current record, nothing happens and DeleteItem is not called.
            If NavigatorControl.BindingSource.Current IsNot Nothing AndAlso DeleteItem() Then
                NavigatorControl.EnableNavigation = True
                ' ResetCurrent resyncs the combo with whatever record the binding source made
                ' current after the removal.
                NavigatorControl.ResetCurrent()
            End If
        End Sub

        Private Sub OnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles baseNavigatorUserControl.NavigatorSelectedIndexChanged
            OnCboNavigatorSelectedIndexChanged()
        End Sub
    End Class

End Namespace
