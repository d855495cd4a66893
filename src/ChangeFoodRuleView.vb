' Lets a user browse and edit change food rules. A navigator walks a list of rules bound through
' bsChangeFoodRule, and each rule's food rows are edited in grdFoods through bsFoods. The
' presenter supplies the data, the lookup lists, new objects, permissions and validation. The view
' runs validation again after list changes, cell edits and row button clicks, and uses the result
' to enable navigation and the add/remove row buttons. Deleted rules and rows are kept in deleted
' lists instead of being dropped. The Presenter property must be set before OnLoad, because OnLoad
' and most handlers call _presenter directly.
Imports TALMEBEX.Infrastructure.Control

<Microsoft.Practices.CompositeUI.SmartParts.SmartPart()> _
Public Class ChangeFoodRuleView
    Inherits TALMEBEX.Infrastructure.Layout.BaseClass_Navigator_Form
    Implements IChangeFoodRuleView

#Region "Private members"
    ''' <summary>
    ''' Assigned only through the Presenter property setter. Some event handlers exit early while it
    ''' is still Nothing.
    ''' </summary>
    Private _presenter As ChangeFoodRuleViewPresenter = Nothing

    ''' <summary>
    ''' Values are used as grdFoods column indexes, so the designer's column order must stay
    ''' FoodItem, ChangeType, Quantity.
    ''' </summary>
    Private Enum GridColumn
        FoodItem   '0
        ChangeType  '1
        Quantity    '2
    End Enum
    ''' <summary>
    ''' Set after a next/previous navigator click. OnCurrentRuleChanged reads it to skip resetting
    ''' the navigator combo, then clears it.
    ''' </summary>
    Private _moveEvent As Boolean = False
#End Region

#Region "Constructor"
    ''' <summary>
    ''' With TopLevel off, the form can be hosted as a child control inside another container.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.TopLevel = False

    End Sub
#End Region

#Region "Presenter"
    <Microsoft.Practices.ObjectBuilder.CreateNew()> _
    Public WriteOnly Property Presenter() As ChangeFoodRuleViewPresenter
        Set(ByVal value As ChangeFoodRuleViewPresenter)
            ' Links both ways, so the presenter can call back into this view through
            ' IChangeFoodRuleView.
            _presenter = value
            _presenter.View = Me
        End Set
    End Property
#End Region

#Region "Key Properties"
    ''' <summary>
    ''' Is Nothing when the rule list is empty or has no current item; callers such as
    ''' btnAddRow_Click check for that.
    ''' </summary>
    Friend ReadOnly Property CurrentBoundItem() As TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRule Implements IChangeFoodRuleView.CurrentBoundItem
        Get
            Return CType(bsChangeFoodRule.Current, TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRule)
        End Get
    End Property

    Friend ReadOnly Property CurrentBoundFood() As TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRuleProdContainer Implements IChangeFoodRuleView.CurrentBoundFood
        Get
            Dim foodItem As TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRuleProdContainer = Nothing
            If bsFoods IsNot Nothing Then
                ' While the food list is being swapped the position can still be -1, and Current
                ' then fails instead of giving Nothing.
                If bsFoods.Position >= 0 AndAlso bsFoods.Current IsNot Nothing Then
                    foodItem = CType(bsFoods.Current, TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRuleProdContainer)
                End If
            End If
            ' Is Nothing when bsFoods is unset, its position is negative, or it has no current
            ' row.
            Return foodItem
        End Get
    End Property
#End Region

#Region "Overriden View Methods"
    ''' <summary>
    ''' The presenter loads its data first, because later steps here and in FormatInitialView read
    ''' presenter values such as StateFoodDeliveryType.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        _presenter.OnViewReady()

        'always LOAD in read only mode
        Me.MakeReadOnly(True)

        MyBase.OnLoad(e)

        FormatInitialView()

    End Sub

    ''' <summary>
    ''' Switches the rule fields and the grid between view and edit mode, and shows the required
    ''' markers only while editing. On read-only it also disables both row buttons and clears
    ''' RowEditing. On editable it leaves the buttons alone, so DetermineRowButtonsEnabled decides
    ''' them.
    ''' </summary>
    Protected Overrides Sub MakeReadOnly(ByVal value As Boolean) Implements IChangeFoodRuleView.MakeReadOnly


        Me.txtChangeRuleName.ReadOnly = value
        Me.txtChangeRuleName.TabStop = Not value
        Me.extBase.SetRequired(Me.lblRuleName, Not value)
        If value Then
            ' Entering read-only discards the name box's undo history, so an earlier edit cannot
            ' be undone into a read-only field.
            Me.txtChangeRuleName.ClearUndo()
        End If

        Me.cboProfile.ReadOnly = value
        Me.extBase.SetRequired(Me.lblProfile, Not value)


        ' MAKE GRID READ ONLY
        Me.grdFoods.ReadOnly = value
        Me.grdFoods.TabStop = Not value

        ' MAKE BUTTONS READ ONLY
        If value Then
            Me.btnAddRow.Enabled = Not value
            Me.btnRemoveRow.Enabled = Not value
            Me.grdFoods.RowEditing = -1
        End If


    End Sub

    Protected Overrides Sub OnMoveNextItemClick()
        MyBase.OnMoveNextItemClick()
        ' The flag is set after the base move returns; OnCurrentRuleChanged reads it and then
        ' clears it.
        _moveEvent = True
    End Sub

    Protected Overrides Sub OnMovePreviousItemClick()
        MyBase.OnMovePreviousItemClick()
        _moveEvent = True
    End Sub

    Protected Overrides Sub OnAddNewItemClick()
        ' Focus moves to the neutral txtFocus first, so the control that had focus finishes any
        ' pending edit before the base adds an item.
        SetFocus()
        MyBase.OnAddNewItemClick()
    End Sub

    Protected Overrides Sub OnEditItemClick()
        SetFocus()
        MyBase.OnEditItemClick()
        ' The current rule is checked against the whole rule list. Navigation stays on only if it
        ' is valid, so the user cannot leave an invalid rule.
        Dim boolResult As Boolean = _presenter.ValidateRule(CurrentBoundItem, CType(bsChangeFoodRule.List, TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRule)))
        NavigatorControl.EnableNavigation = boolResult
        Me.DetermineRowButtonsEnabled(boolResult)


        Me.txtChangeRuleName.Focus()
    End Sub

    ''' <summary>
    ''' Returns False and changes nothing if the user cancels. Otherwise it removes the current rule
    ''' and returns True.
    ''' </summary>
    Protected Overrides Function DeleteItem() As Boolean
        Dim deleteResult As Boolean = _presenter.ConfirmDeletion("Change Food Rule")

        If deleteResult Then
            Dim deleteRule As TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRule
            deleteRule = CurrentBoundItem
            ' A rule that was already saved is queued in the deleted list so its removal can be
            ' persisted. A new rule is only dropped from the binding source.
            If Not deleteRule.isNew Then
                _presenter.ChangeFoodRuleData.cChangeFoodRuleDeletedList.Add(deleteRule)
            End If
            bsChangeFoodRule.RemoveCurrent()
            ' Errors are cleared because they belonged to the rule that was just removed.
            _presenter.ClearAllErrors()
        End If
        Return deleteResult

    End Function

    Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
        ' Permissions come from the presenter per ViewName, and a Nothing result denies add, edit
        ' and delete. The fields are set before MyBase.OnShown is called.
        Dim unitAccess As TALMEBEX.Infrastructure.Interface.IUnitAccess = _presenter.SetSecurity(Me.ViewName)

        ' If no unit access is returned, set permissions to false
        If unitAccess IsNot Nothing Then
            _canAdd = unitAccess.CanAdd
            _canEdit = unitAccess.CanEdit
            _canDelete = unitAccess.CanDelete
        Else
            _canAdd = False
            _canEdit = False
            _canDelete = False
        End If

        ' SET SECURITY ON GRID
        Me.grdFoods.SetSecurity(_canAdd, _canEdit, _canDelete)

        MyBase.OnShown(e)

    End Sub

#End Region
    ''' <summary>
    ''' Rebinds the whole view: the rule source, the food row member, the navigator, the profile
    ''' combo and both grid combo columns, and finally the grid and navigator state.
    ''' </summary>
    Public Sub BindData() Implements IChangeFoodRuleView.BindData

        'PREPARE TO BIND EACH OF THE COMPONENTS
        ' FOR THE ONE BEING DATA BOUND DIRECTLY TO THE DATASET // DIRECT BINDING OF BS TO DATASET
        bsChangeFoodRule.DataSource = _presenter.ChangeFoodRuleData
        ' The members are set again after the data source, since a type given as data source
        ' (as the designer does) can leave them empty.
        bsChangeFoodRule.DataMember = "cChangeFoodRuleList"
        ' Names the list of food rows that grdFoods shows through bsFoods.
        bsFoods.DataMember = "cChangeFoodRuleProdContainerList"

        ' THIS COMBO IS BOUND TO ITSELF, SO NEED TO SET UP A SELECTED ITEM
        Me.NavigatorControl.DisplayMember = "Name"
        Me.NavigatorControl.ValueMember = "ID"

        ' FOR THE PROFILE COMBO, MUST FIRST CLEAR THE DATABINDING FROM BS AND WIRE UP THE LISTS ON ITS OWN
        Me.cboProfile.DataBindings.Clear()
        Me.cboProfile.ValueMember = "ID"
        Me.cboProfile.DisplayMember = "DisplayName"
        Me.cboProfile.MyList = Me._presenter.ParticipantProfiles
        Me.cboProfile.MyActiveList = Me._presenter.ActiveParticipantProfiles
        Me.cboProfile.DataBindings.Add(New WicBinding("SelectedValue", bsChangeFoodRule, "PPro_ID", True))

        ' FOR THE TWO GRID COMBO COLUMNS, MUST HANDLE EACH ONE
        With Me.cboSubcategory
            .ValueMember = "ID"
            .DisplayMember = "FIDc"
            ' No dropdown button is drawn until a cell is edited.
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.[Nothing]
            ' The column holds every container, so rows that point at an inactive container still
            ' display. OnEditingControlShowing swaps the editing combo to the active list only.
            .DataSource = _presenter.AllContainers
        End With
        With Me.cboChangeType
            .ValueMember = "AssignedCd"
            .DisplayMember = "LongDc"
            .DisplayStyle = DataGridViewComboBoxDisplayStyle.[Nothing]
            ' Like the container column, the column keeps the full code list, and editing switches
            ' to the active codes.
            .DataSource = _presenter.ChangeTypeCodes
        End With

        'SET UP THE FOODS FOR LIST OF CONTAINERS IN THAT GRID
        Me.grdFoods.DataSource = Me.bsFoods
        Me.NavigatorControl.ResetCurrent()
        Me.NavigatorControl.EnableNavigation = True
    End Sub

    ''' <summary>
    ''' Rebinds, then moves to the rule whose ID equals lastID. For example, if the third rule
    ''' matches, Position becomes 2. With no match, the position stays wherever the rebinding left
    ''' it.
    ''' </summary>
    Public Sub BindData(ByVal lastID As System.Guid) Implements IChangeFoodRuleView.BindData
        ' FIRST GET EVERYTHING TO BIND CORRECTLY
        Me.BindData()

        ' THEN SET THE CURRENT POSITION OF THE BINDING SOURCE FROM THE LASTID
        Dim i As Integer
        For i = 0 To Me.bsChangeFoodRule.Count - 1
            If (CType(Me.bsChangeFoodRule(i), TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRule)).ID = lastID Then
                Me.bsChangeFoodRule.Position = i
                Exit Sub
            End If
        Next
    End Sub

    Public Sub SetFocus() Implements IChangeFoodRuleView.SetFocus
        ' txtFocus is a neutral focus target; moving focus there makes the control that had focus
        ' give it up.
        Me.txtFocus.Focus()
    End Sub

    Private Sub PrepareToSave() Implements IChangeFoodRuleView.PrepareToSave
        ' Detaches the grid from bsFoods before a save; BindData attaches it again.
        Me.grdFoods.DataSource = Nothing
    End Sub

    Private Sub PrepareToClose() Implements IChangeFoodRuleView.PrepareToClose

        ' SET RAISELISTCHANGEDEVENTS TO FALSE TO AVOID THE BINDINGSOURCE.REMOVECURRENT CALL IN CONTROLLER.CLOSE TO CAUSE
        If Me.bsChangeFoodRule IsNot Nothing Then
            Me.bsChangeFoodRule.RaiseListChangedEvents = False
            ' Clearing this WithEvents field also unhooks every Handles bsChangeFoodRule handler,
            ' so none of them run during the close.
            Me.bsChangeFoodRule = Nothing
        End If

    End Sub

#Region "BINDING SOURCE HANDLING: RULE PROPERTIES"

    ''' <summary>
    ''' For a new rule with validation on, it validates the rule and gates navigation. For an
    ''' existing rule, it acts only when the position differs from the presenter's remembered
    ''' RecPosChangeFoodRule. The navigator combo is resynced unless the change came from a
    ''' next/previous click. Focus is then parked and the flag cleared.
    ''' </summary>
    Protected Overridable Sub OnCurrentRuleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bsChangeFoodRule.CurrentChanged
        Dim boolResult As Boolean = False
        Dim isNewRule As Boolean = False

        If _enableValidate AndAlso Me._presenter IsNot Nothing AndAlso _
            Me.NavigatorControl.BindingSource IsNot Nothing AndAlso Me.CurrentBoundItem IsNot Nothing AndAlso _
            Me.CurrentBoundItem.isNew Then
            isNewRule = True
            boolResult = _presenter.ValidateRule(Me.CurrentBoundItem, CType(Me.bsChangeFoodRule.List, TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRule)))
            Me.NavigatorControl.EnableNavigation = boolResult
        End If

        If isNewRule Then
            Me.DetermineRowButtonsEnabled(boolResult)
        ElseIf _presenter.RecPosChangeFoodRule <> bsChangeFoodRule.Position Then
            If Not Me._moveEvent Then
                Me.NavigatorControl.ResetCurrent()
                MyBase.OnCboNavigatorSelectedIndexChanged()
            End If
            Me.SetFocus()
            _moveEvent = False
        End If

        ' The position is stored on every call, so the next CurrentChanged compares against it.
        _presenter.RecPosChangeFoodRule = bsChangeFoodRule.Position

    End Sub

    Private Sub OnAddingNewRule(ByVal sender As Object, ByVal e As System.ComponentModel.AddingNewEventArgs) Handles bsChangeFoodRule.AddingNew
        ' The presenter builds the new rule, so its defaults and ID come from there rather than
        ' from the binding source.
        e.NewObject = Me._presenter.CreateChangeFoodRule
        ' may be the first item added
        Me.txtChangeRuleName.Focus()

        ' A new rule can take its first food row right away; removing rows starts disabled.
        Me.btnAddRow.Enabled = True
        Me.btnRemoveRow.Enabled = False
    End Sub

    Private Sub OnListChangedRule(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles bsChangeFoodRule.ListChanged

        If Me._presenter Is Nothing Then Exit Sub

        ' Only additions and edits of rules trigger validation. Deletions and resets are skipped,
        ' as is everything while _enableValidate is off.
        If _enableValidate AndAlso (e.ListChangedType = System.ComponentModel.ListChangedType.ItemAdded Or _
                                    e.ListChangedType = System.ComponentModel.ListChangedType.ItemChanged) Then

            ' VALIDATE
            Dim boolResult As Boolean = _presenter.ValidateRule(Me.CurrentBoundItem, CType(Me.bsChangeFoodRule.List, TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRule)))
            Me.NavigatorControl.EnableNavigation = boolResult
            Me.DetermineRowButtonsEnabled(boolResult)

        End If

    End Sub

#End Region

#Region "GRID SELECTION FROM BS HANDLING - ITEM PROPERTIES"

    Private Sub OnListChangedFood(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles bsFoods.ListChanged
        If Me._presenter Is Nothing Then Exit Sub
        ' Runs only when a current food row exists; it validates that row and the whole rule.
        If _enableValidate AndAlso Me.CurrentBoundFood IsNot Nothing AndAlso (e.ListChangedType = System.ComponentModel.ListChangedType.ItemAdded Or _
                                                         e.ListChangedType = System.ComponentModel.ListChangedType.ItemChanged) Then
            Dim boolResult As Boolean = FoodRowAndModelAreValid(False)
            Me.NavigatorControl.EnableNavigation = boolResult
            Me.DetermineRowButtonsEnabled(boolResult)
        End If
    End Sub

    ''' <summary>
    ''' After the food item cell is edited, the handler looks up the chosen container by PCon_ID and
    ''' then its product by Prod_ID. If the product's DecimalBasedIssuanceCd differs from the row's,
    ''' it copies the code and resets Quantity to 0. The quantity format depends on that code in
    ''' OnEditingControlShowing.
    ''' </summary>
    Private Sub grdFoods_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFoods.CellEndEdit

        ' When the container (product) selection in the grid has changed,
        ' this code will reset the grid quantity field if the issuance code differs
        If Me.grdFoods.CurrentCell.ColumnIndex = GridColumn.FoodItem Then
            ''check if the container matches the IssuanceCodes
            Dim containerID As Guid = Nothing
            If Me.CurrentBoundFood IsNot Nothing Then
                containerID = Me.CurrentBoundFood.PCon_ID
            End If
            Dim conReadOnly As TALMEBEX.FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly = Nothing
            If Me._presenter.FoodItemList.ContainsKey(containerID) Then
                conReadOnly = Me._presenter.FoodItemList(containerID)
                Dim prodReadOnly As TALMEBEX.FoodRuleController.Interface.BusinessEntities.cProductReadOnly = Nothing
                If Me._presenter.ProductSortedList.ContainsKey(conReadOnly.Prod_ID) Then
                    prodReadOnly = Me._presenter.ProductSortedList(conReadOnly.Prod_ID)
                    If (Me.CurrentBoundFood.DecimalBasedIssuanceCd <> prodReadOnly.DecimalBasedIssuanceCd) Then
                        Me.CurrentBoundFood.DecimalBasedIssuanceCd = prodReadOnly.DecimalBasedIssuanceCd
                        Me.grdFoods.Item(GridColumn.Quantity, Me.grdFoods.CurrentRow.Index).Value = 0
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A blank quantity is replaced with 0, so the cell never validates as an empty string. The
    ''' column is identified by comparing its name with txtQuantity.
    ''' </summary>
    Private Sub OnCellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles grdFoods.CellValidating

        If Me.grdFoods.Columns(e.ColumnIndex).Name.Equals(Me.txtQuantity.Name) Then
            If String.IsNullOrEmpty(e.FormattedValue.ToString().Trim()) Then
                Me.grdFoods.Item(GridColumn.Quantity, Me.grdFoods.CurrentRow.Index).Value = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Before the editor appears, the current row and rule are validated to gate navigation. Combo
    ''' editors are then switched to active-only lists, and text editors get input rules.
    ''' </summary>
    Private Sub OnEditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdFoods.EditingControlShowing
        Dim boolResult As Boolean

        If Me.CurrentBoundFood IsNot Nothing Then
            boolResult = FoodRowAndModelAreValid(False)
            Me.NavigatorControl.EnableNavigation = boolResult
        End If

        If TypeOf Me.grdFoods.EditingControl Is ComboBox Then

            Dim foodItemCombo As ComboBox

            If Me.grdFoods.CurrentCell.ColumnIndex = GridColumn.FoodItem Then
                foodItemCombo = CType(Me.grdFoods.EditingControl, ComboBox)

                ' The selection is captured before DataSource is replaced, because replacing a
                ' combo's data source resets its selection.
                Dim selectedContainer As TALMEBEX.FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly = DirectCast(foodItemCombo.SelectedItem, TALMEBEX.FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly)
                foodItemCombo.DisplayMember = "FIDc"
                foodItemCombo.ValueMember = "ID"
                Dim ActiveContainers As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly)
                ActiveContainers = _presenter.AllActiveContainers
                If Not ActiveContainers Is Nothing Then
                    foodItemCombo.DataSource = ActiveContainers
                End If
                ' A selection that is not active is not in the active list, so the first active
                ' entry is chosen instead; so it is for a new row, with nothing chosen yet.
                If selectedContainer IsNot Nothing AndAlso selectedContainer.Status = "A" Then
                    foodItemCombo.SelectedItem = selectedContainer
                Else
                    foodItemCombo.SelectedIndex = 0
                End If
            ElseIf Me.grdFoods.CurrentCell.ColumnIndex = GridColumn.ChangeType Then
                Dim changeTypeCombo As ComboBox = CType(Me.grdFoods.EditingControl, ComboBox)
                ' The selected code is captured before its data source is replaced, for the same
                ' reason as the container combo.
                Dim selectedcd As TALMEBEX.CodeController.Interface.BusinessEntities.cCode = DirectCast(changeTypeCombo.SelectedItem, TALMEBEX.CodeController.Interface.BusinessEntities.cCode)
                changeTypeCombo.DisplayMember = "LongDc"
                changeTypeCombo.ValueMember = "AssignedCd"
                Dim ActiveChangeTypeCds As TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.CodeController.Interface.BusinessEntities.cCode)
                ActiveChangeTypeCds = _presenter.ActiveChangeTypeCodes
                If Not ActiveChangeTypeCds Is Nothing Then
                    changeTypeCombo.DataSource = ActiveChangeTypeCds
                    If selectedcd IsNot Nothing AndAlso selectedcd.Status = "A" Then
                        changeTypeCombo.SelectedItem = selectedcd
                    Else
                        changeTypeCombo.SelectedIndex = 0
                    End If
                End If
            End If
        End If

        If TypeOf Me.grdFoods.EditingControl Is TextBox Then
            ' The issuance code on the row decides how many characters and which value type the
            ' quantity editor accepts.
            If Me.grdFoods.CurrentCell.ColumnIndex = GridColumn.Quantity Then
                'remember if quantity number total length should be 6 or 5 or 3 (for all other deliveryTypes)

                If (Not Me.CurrentBoundFood Is Nothing) AndAlso _
                    Not String.IsNullOrEmpty(Me.CurrentBoundFood.DecimalBasedIssuanceCd) AndAlso _
                    (Me.CurrentBoundFood.DecimalBasedIssuanceCd.Trim = "HUND" Or Me.CurrentBoundFood.DecimalBasedIssuanceCd.Trim = "QRTR") Then

                    ' Three integer digits plus a point and two decimals fit in 6 characters, as
                    ' in 123.45.
                    Me.extBase.SetValueType(Me.grdFoods.EditingControl, AcceptedType.number_type)
                    Me.extBase.SetIntegerLength(Me.grdFoods.EditingControl, 3)
                    Me.txtQuantity.MaxInputLength = 6
                    'eg: *.00
                ElseIf (Not Me.CurrentBoundFood Is Nothing) AndAlso _
                    Not String.IsNullOrEmpty(Me.CurrentBoundFood.DecimalBasedIssuanceCd) AndAlso _
                    (Me.CurrentBoundFood.DecimalBasedIssuanceCd.Trim = "TENS" Or Me.CurrentBoundFood.DecimalBasedIssuanceCd.Trim = "HALF") Then

                    ' Three integer digits plus a point and one decimal fit in 5 characters, as in
                    ' 123.5.
                    Me.extBase.SetValueType(Me.grdFoods.EditingControl, AcceptedType.number_type)
                    Me.extBase.SetIntegerLength(Me.grdFoods.EditingControl, 3)
                    Me.txtQuantity.MaxInputLength = 5
                    'eg: *.0
                Else

                    ' Any other code, or none, allows whole numbers of up to 3 digits, as in 125.
                    Me.extBase.SetValueType(Me.grdFoods.EditingControl, AcceptedType.integer_type)
                    Me.extBase.SetIntegerLength(Me.grdFoods.EditingControl, 3)
                    Me.txtQuantity.MaxInputLength = 3
                    'eg: *

                End If

            Else 'not Quantity 
                ' All other text cells accept plain strings.
                Me.extBase.SetValueType(Me.grdFoods.EditingControl, AcceptedType.string_type)
            End If
        End If
    End Sub

#End Region

#Region "GRID BUTTON HANDLING"

    ' THIS ADDS A NEW ITEM to the bs only, not the datasource/object collection.
    Private Sub btnAddRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRow.Click
        ' A new food row needs a current rule, since OnAddingNewFood builds it with that rule's
        ' ID.
        If Me.CurrentBoundItem Is Nothing Then Exit Sub

        Dim boolIsValid As Boolean

        ' if editing, then validate
        If Me.grdFoods.RowEditing > -1 Then  ' IF A ROW IS BEING EDITED, NEED TO VERIFY ITS CORRECT
            boolIsValid = FoodRowAndModelAreValid(True)
        Else
            Me.grdFoods.RowValid = True
        End If

        If Me.grdFoods.RowValid Then
            ' AddNew raises AddingNew, and OnAddingNewFood supplies the presenter-built row.
            Me.bsFoods.AddNew()
            ' The new row is the last; AddNew does not always move to it.
            Me.bsFoods.Position = Me.bsFoods.Count - 1
            ' Refreshing the currency manager updates the grid, so CurrentRow is the new row
            ' before CurrentCell is set on it.
            Me.bsFoods.CurrencyManager.Refresh()
            Me.grdFoods.CurrentCell = Me.grdFoods.Item(GridColumn.FoodItem, Me.grdFoods.CurrentRow.Index)

            ' Begin to edit the FoodItem cell
            Me.grdFoods.BeginEdit(True)
        End If
    End Sub

    ''' <summary>
    ''' The row gets the current rule's ID, tying it to its parent rule.
    ''' </summary>
    Private Sub OnAddingNewFood(ByVal sender As Object, ByVal e As System.ComponentModel.AddingNewEventArgs) Handles bsFoods.AddingNew
        e.NewObject = _presenter.CreateRuleProdContainer(Me.CurrentBoundItem.ID)
    End Sub

    Private Sub btnRemoveRow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveRow.Click
        Dim containerText As String = String.Empty

        ' The confirmation text matches the FoodItem column header that FormatInitialView sets
        ' from the same delivery type.
        If _presenter.StateFoodDeliveryType = "EBT" Then
            containerText = "Category / Subcategory"
        Else
            containerText = "Food Item"
        End If

        Dim deleteResult As Boolean = _presenter.ConfirmDeletion(containerText)

        If deleteResult Then
            Dim deleteCurrentRow As Integer = Me.grdFoods.CurrentCell.RowIndex
            ' The row is taken by the grid's current row index, which assumes the grid rows follow
            ' bsFoods order.
            Dim deletedFood As TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRuleProdContainer = CType(Me.bsFoods.Item(deleteCurrentRow), TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRuleProdContainer)

            ' Removed rows are kept in the rule's deleted list.
            CurrentBoundItem.cChangeFoodRuleProdContainerDeletedList.Add(deletedFood)
            Me.bsFoods.Remove(Me.grdFoods.CurrentRow.DataBoundItem)
            ' After the removal there is no pending invalid row; the old food errors are cleared
            ' and the rule is validated again.
            Me.grdFoods.RowValid = True
            _presenter.ClearFoodErrors()

            Dim boolresult As Boolean = _presenter.ValidateRule(Me.CurrentBoundItem, CType(Me.bsChangeFoodRule.List, TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRule)))
            Me.NavigatorControl.EnableNavigation = boolresult
            Me.DetermineRowButtonsEnabled(boolresult)

        End If
    End Sub

    ''' <summary>
    ''' Sizes the navigator parts, styles the grid headers, and picks the food column header from
    ''' the presenter's delivery type.
    ''' </summary>
    Private Sub FormatInitialView()
        baseNavigatorUserControl.TabStop = False
        baseNavigatorUserControl.lblNavigatorLeft.TextAlign = ContentAlignment.MiddleRight
        baseNavigatorUserControl.cboNavigator.Size = New System.Drawing.Size(340, 25)
        baseNavigatorUserControl.lblNavigatorLeft.Size = New System.Drawing.Size(140, 22)

        'formats for grid
        Dim ColumnHeaderStyle As New DataGridViewCellStyle()
        ColumnHeaderStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        ColumnHeaderStyle.BackColor = Color.MidnightBlue
        ColumnHeaderStyle.Font = New System.Drawing.Font("Tahoma", 8.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ColumnHeaderStyle.ForeColor = Color.WhiteSmoke
        ColumnHeaderStyle.WrapMode = DataGridViewTriState.[False]
        Me.grdFoods.ColumnHeadersDefaultCellStyle = ColumnHeaderStyle

        If _presenter.StateFoodDeliveryType = "EBT" Then
            Me.cboSubcategory.HeaderText = "Category / Subcategory"
        Else
            Me.cboSubcategory.HeaderText = "Food Item"
        End If
    End Sub

    ''' <summary>
    ''' When valid, Add is on. When invalid, Add is off only if the grid already has rows, so an
    ''' empty rule can still get its first row; for example, invalid with 0 rows leaves Add on.
    ''' Remove is on only when the current rule has at least one food row.
    ''' </summary>
    Private Sub DetermineRowButtonsEnabled(ByVal valid As Boolean)
        'Handles Add Row buttons enabled on current valid milestone and row 
        If valid Then
            btnAddRow.Enabled = True
        Else
            If Me.grdFoods.RowCount > 0 Then
                btnAddRow.Enabled = False
            Else
                btnAddRow.Enabled = True
            End If
        End If
        If Not Me.CurrentBoundItem Is Nothing AndAlso Me.CurrentBoundItem.cChangeFoodRuleProdContainerList.Count > 0 Then
            btnRemoveRow.Enabled = True
        Else
            btnRemoveRow.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Validates the food row, taken from the edit item when useEditItem is True and from the bound
    ''' row otherwise. It stores that result in grdFoods.RowValid, which btnAddRow_Click reads. The
    ''' whole rule is always validated too, and the result is True only when both pass.
    ''' </summary>
    Private Function FoodRowAndModelAreValid(ByVal useEditItem As Boolean) As Boolean
        ' CHECK BASIC FOOD ROW FIRST
        If useEditItem Then
            Me.grdFoods.RowValid = _presenter.ValidateFoods(Me.grdFoods.CurrentEditItem(Of TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRuleProdContainer)())
        Else
            Me.grdFoods.RowValid = _presenter.ValidateFoods(Me.CurrentBoundFood)
        End If
        Dim gridrowvalid As Boolean = Me.grdFoods.RowValid

        'NOW CHECK THE MODEL AS A WHOLE // WILL NEED THE GRID ROW INFORMATION THOUGH ...
        Dim ruleIsvalid As Boolean = _presenter.ValidateRule(Me.CurrentBoundItem, CType(Me.bsChangeFoodRule.List, TALMEBEX.Infrastructure.Interface.BusinessEntities.ClientList(Of TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities.cChangeFoodRule)))

        'RETURN RULE AND THEN GRID VALUES
        Return ruleIsvalid AndAlso gridrowvalid
    End Function
#End Region
End Class
